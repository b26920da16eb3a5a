''' <summary>The GeneralOptionConnectionStringGetter retrieves the connection string from a specified general option.</summary>
Public Class GeneralOptionConnectionStringGetter
    Implements IConnectionStringGetter

#Region " Constructors "
    Public Sub New(ByVal generalOptionName As String)
        If String.IsNullOrEmpty(generalOptionName) Then Throw New ArgumentNullException("generalOptionName")
        myGeneralOptionName = generalOptionName
    End Sub
#End Region

#Region " GeneralOptionName "
    ''' <summary>
    ''' The option is looked up on every read, so a changed option yields the new connection string.
    ''' If the option's value is Nothing, ToString throws a NullReferenceException.
    ''' </summary>
    Public ReadOnly Property ConnectionString() As String Implements IConnectionStringGetter.ConnectionString
        Get
            Return DefaultObjects.ApplicationDescription.GeneralOptions(myGeneralOptionName).Value.ToString
        End Get
    End Property
    Private myGeneralOptionName As String
#End Region
End Class
