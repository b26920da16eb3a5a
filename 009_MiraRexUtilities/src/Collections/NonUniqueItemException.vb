' Serializable exception with only the standard constructors, each passing its arguments straight
' to Exception.
Namespace Collections
  <Serializable()> _
  Public Class NonUniqueItemException
    Inherits Exception

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
      MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal inner As Exception)
      MyBase.New(message, inner)
    End Sub

    ''' <summary>
    ''' Used when a serialized instance is read back.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
      MyBase.New(info, context)
    End Sub
  End Class
End Namespace
