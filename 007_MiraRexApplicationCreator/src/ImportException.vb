''' <summary>
''' Thrown when a data import fails.
''' </summary>
<Serializable()> _
Public Class ImportException
    Inherits Exception

    ''' <summary>
    ''' Wraps the failure that stopped the import, keeping it as InnerException.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    ''' <summary>
    ''' Rebuilds the exception from serialized data, as the Serializable class needs.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
