Imports MiraRex.ApplicationCreator.SqlServer

Partial Public MustInherit Class UpdateActionBase
  Implements ISqlServerVersioningUpdateAction

#Region "Initialization"

  Protected Sub New(application As ApplicationDescription)
    If application Is Nothing Then Throw New ArgumentNullException("application")

    myApplication = application

    ' Determine the SQL Server update statement ASAP in order to avoid changes to SqlServerVersioningBaseIDs later:
    For Each VersioningScope As VersioningScope In myApplication.VersioningScopes
      For Each UpdatePackage As UpdatePackage In VersioningScope.UpdatePackages
        For Each UpdateAction As UpdateActionBase In UpdatePackage.UpdateActions
          ' This runs before the derived constructor body, so the instance being built cannot
          ' yet be in any package. Only actions already registered get their statements fixed
          ' here.
          UpdateAction.DetermineUpdateStatement()
        Next
      Next
    Next
  End Sub

#End Region

#Region "Public Properties"

  ''' <summary>Provides access to the <see cref="ApplicationDescription"/>.</summary>
  Protected ReadOnly Property Application As ApplicationDescription
    Get
      Return myApplication
    End Get
  End Property

  ''' <summary>Gets or sets the time, in seconds, to execute this command before terminating the attempt and generating an error (i.e., the value of the property SqlCommand.CommandTimeout).</summary>
  Public Property CommandTimeoutSeconds As Integer Implements ISqlServerVersioningUpdateAction.CommandTimeoutSeconds
    Get
      Return myCommandTimeoutSeconds
    End Get
    Set(value As Integer)
      ' Zero is accepted and is also the field's default. For SqlCommand.CommandTimeout it means
      ' no time limit.
      If value < 0 Then Throw New ArgumentOutOfRangeException("CommandTimeoutSeconds", "CommandTimeoutSeconds must not be negative.")

      myCommandTimeoutSeconds = value
    End Set
  End Property

  ''' <summary>Retrieves the SQL Server update statement(s) associated with this <see cref="UpdateActionBase"/>.</summary>
  Public Sub DetermineUpdateStatement() Implements ISqlServerVersioningUpdateAction.DetermineUpdateStatement
    ' The statement is computed at most once. A Nothing result is stored as an empty string, so
    ' later calls never call GetSqlServerVersioningUpdateStatements again.
    If mySqlServerUpdateStatement Is Nothing Then
      mySqlServerUpdateStatement = GetSqlServerVersioningUpdateStatements()
      If mySqlServerUpdateStatement Is Nothing Then mySqlServerUpdateStatement = String.Empty
    End If
  End Sub

  ''' <summary>Retrieves the SQL Server update statement(s) associated with this <see cref="UpdateActionBase"/>.</summary>
  Public ReadOnly Property SqlServerUpdateStatement As String Implements ISqlServerVersioningUpdateAction.SqlServerUpdateStatement
    Get
      ' Reading the property determines the statement on first access if nothing earlier has
      ' done so.
      DetermineUpdateStatement()
      Return mySqlServerUpdateStatement
    End Get
  End Property

  ''' <summary>Returns or sets whether this UpdateAction must be executed on fresh installations of the application
  ''' (in this case, the current model is applied and the respective statements of this <see cref="UpdateActionBase"/>
  ''' are usually unnecessary. For this reason, the default value for this purpose is False).</summary>
  Public Property ExecuteOnFreshInstallation As Boolean Implements ISqlServerVersioningUpdateAction.ExecuteOnFreshInstallation

#End Region

#Region "Private Fields"

  Private myApplication As ApplicationDescription
  Private myCommandTimeoutSeconds As Integer
  ''' <summary>
  ''' Nothing means not yet determined. An empty string means determined, with no statements.
  ''' </summary>
  Private mySqlServerUpdateStatement As String

#End Region

End Class
