Namespace SqlServer

  ''' <summary>
  ''' An update action of a versioning scope that brings a SQL Server database to the next version.
  ''' </summary>
  Public Interface ISqlServerVersioningUpdateAction

    Property CommandTimeoutSeconds As Integer

    Sub DetermineUpdateStatement()

    ReadOnly Property SqlServerUpdateStatement As String

    Property ExecuteOnFreshInstallation As Boolean

  End Interface

End Namespace
