''' <summary>
''' Thrown by Store where changes can't be saved, such as an Ansatz or Erläuterung that others
''' changed or deleted meanwhile.
''' </summary>
<Serializable()>
Public Class AnsatzerfassungException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
