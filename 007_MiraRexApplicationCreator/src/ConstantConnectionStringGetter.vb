''' <summary>
''' Supplies a connection string that is fixed at construction, through IConnectionStringGetter. The
''' constructor throws ArgumentNullException for null and for empty input alike, so ConnectionString
''' always returns a non-empty value.
''' </summary>
Public Class ConstantConnectionStringGetter
    Implements IConnectionStringGetter

    Private myConnectionString As String

    Public Sub New(ByVal connectionString As String)
        If String.IsNullOrEmpty(connectionString) Then
            Throw New ArgumentNullException("connectionString")
        Else
            myConnectionString = connectionString
        End If
    End Sub

    Public ReadOnly Property ConnectionString() As String Implements IConnectionStringGetter.ConnectionString
        Get
            Return myConnectionString
        End Get
    End Property
End Class
