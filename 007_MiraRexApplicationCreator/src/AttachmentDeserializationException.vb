Option Explicit On
Option Infer Off
Option Strict On

''' <summary>
''' The class is marked Serializable so the exception can be serialized; every constructor only
''' passes its arguments on to Exception.
''' </summary>
<Serializable()> _
Public Class AttachmentDeserializationException
  Inherits Exception

  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(ByVal message As String, ByVal innerException As Exception)
    MyBase.New(message, innerException)
  End Sub

  ''' <summary>
  ''' The formatter calls this constructor when it deserializes an instance; without it, a
  ''' serialized exception could not be rebuilt.
  ''' </summary>
  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

End Class
