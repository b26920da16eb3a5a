''' <summary>
''' Wraps a failure while querying the database version. DatabaseVersionAccessor creates one with
''' the original error inside and logs it.
''' </summary>
<Serializable()> _
Public Class DatabaseVersionException
  Inherits Exception

  Public Sub New()
  End Sub

  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub

  Public Sub New(ByVal message As String, ByVal inner As Exception)
    MyBase.New(message, inner)
  End Sub

  Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub
End Class
