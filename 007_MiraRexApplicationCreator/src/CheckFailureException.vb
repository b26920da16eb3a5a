''' <summary>The CheckFailureException class represents an exception which is thrown when listObject.Check has failed and Abort is not possible.</summary>
<Serializable()>
Public Class CheckFailureException
    Inherits Exception

#Region " Constructors "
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
    ''' Together with the Serializable attribute, this constructor lets the exception be rebuilt
    ''' after crossing a serialization boundary.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region
End Class
