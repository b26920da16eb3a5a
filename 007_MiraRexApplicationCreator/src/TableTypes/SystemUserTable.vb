' Defines a table of system users with a unique, user-filled user name and a last-logon time, and
' records logons in it. Permissions are granted through GrantTrackingPermissions, which also
' creates a tracking view over ID, timestamp, user name and logon time. Check fails if that never
' happened, and TrackLogOn, also run by AutoProcess, writes through that view. GetCurrentUserId
' maps the current user name to its primary key.
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.Utilities


Namespace TableTypes

  Public Class SystemUserTable
    Inherits Table
    Implements IAutoProcess

    Public Const DefaultTableName As String = "SystemUser"
    Public Const DefaultLogOnTimeFieldName As String = "LastLoginTime"

    Private mySystemUserNameField As SystemUserNameField
    Private myLastLogOnTimeField As DateTimeField

    Private myTrackingView As View

    ''' <summary>
    ''' Creates the tracking view once, on the first call; later calls reuse it.
    ''' </summary>
    Private Sub EnsureTrackingView()
      If myTrackingView Is Nothing Then

        myTrackingView = Parent.Views.Add(Name & "Tracking", False)

        With myTrackingView.ViewParts.Add(Name).ViewTables.Add(Me).DisplayFields
          .Add(PrimaryKeyField)
          .Add(TimeStampedField)
          .Add(mySystemUserNameField)
          .Add(myLastLogOnTimeField)
        End With

      End If
    End Sub

    ''' <summary>
    ''' Shared by every constructor. It makes the user name unique and row-describing, and the logon
    ''' time nullable and read-only in the UI.
    ''' </summary>
    Private Sub Finish()
      FriendlyName = "Systembenutzer"
      ManyRowsExpected = True

      mySystemUserNameField = New SystemUserNameField(SystemUserNameField.FieldUsage.UserFilledNotNullable)
      Fields.Add(mySystemUserNameField).CreateIndex(True, True).SetRowDescribing()

      myLastLogOnTimeField = New DateTimeField(DefaultLogOnTimeFieldName, True, DateTimeField.DateTimeUsage.DateAndTime)
      myLastLogOnTimeField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
      Fields.Add(myLastLogOnTimeField).FriendlyName = "Letzte Anmeldung"
    End Sub

    Public Sub New()
      MyBase.New(DefaultTableName)
      Finish()
    End Sub

    Public Sub New(ByVal name As String)
      MyBase.New(name)
      Finish()
    End Sub

    ''' <summary>
    ''' These constructors also add the table to the given definition; the others leave registration
    ''' to the caller.
    ''' </summary>
    Public Sub New(ByVal definition As DatabaseDefinition)
      MyBase.New(DefaultTableName)
      Finish()
      definition.Tables.Add(Me)
    End Sub

    Public Sub New(ByVal definition As DatabaseDefinition, ByVal name As String)
      MyBase.New(name)
      Finish()
      definition.Tables.Add(Me)
    End Sub

    Public ReadOnly Property SystemUserNameField() As SystemUserNameField
      Get
        Return mySystemUserNameField
      End Get
    End Property

    Public ReadOnly Property LastLogOnTimeField() As DateTimeField
      Get
        Return myLastLogOnTimeField
      End Get
    End Property

    ''' <summary>
    ''' With fullAccess the role gets Full rights on the edit view; otherwise its select is
    ''' restricted by ContainsSystemUserExpression. On the tracking view every role gets select and
    ''' import, always under that restriction.
    ''' </summary>
    Public Sub GrantTrackingPermissions(ByVal role As Role, ByVal fullAccess As Boolean)

      With AddEditView().Permissions.Grant(role, Operations.SelectFromAllTables)
        If fullAccess Then
          .PermissionSet.Grant(Operations.Full)
        Else
          .SelectRestriction = New ContainsSystemUserExpression(Me)
        End If
      End With

      EnsureTrackingView()

      myTrackingView.Permissions.Grant(role, Operations.SelectFromAllTables Or Operations.ImportIntoFirstTable).SelectRestriction = New ContainsSystemUserExpression(Me)
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Public Sub TrackLogOn()
      Try
        Using connection As IDbConnection = DefaultObjects.DBFactory.CreateConnection
          connection.Open()
          Using transaction As IDbTransaction = connection.BeginTransaction
            ' Import-by-index style pairs with the ImportIntoFirstTable right that
            ' GrantTrackingPermissions grants on this view.
            Dim accessor As New DataAccessor(DefaultObjects.DBFactory, myTrackingView, DataAccessorImportStyle.ImportByImportIndex)

            Dim userRow As DataRow = accessor.NewRow
            userRow(mySystemUserNameField.Name) = SystemUserNameField.GetCurrentUserName
            userRow(myLastLogOnTimeField.Name) = DateAndTime.Now

            ' Field-based business rules run before the row is added, so the row is complete when
            ' it is saved.
            accessor.CallFieldBasedBusinessRules(userRow, transaction)
            accessor.AddRow(userRow)

            accessor.SaveData(transaction)

            transaction.Commit()
          End Using
        End Using
      Catch ex As Exception ' Fehler beim Login fuehren nicht zu Abbruch
        ' Errors are logged and swallowed. The transaction is committed only after a successful
        ' save, so on failure nothing is committed.
        Logging.Log(ex)
      End Try
    End Sub

    Public Sub AutoProcess() Implements IAutoProcess.AutoProcess
      TrackLogOn()
    End Sub

    ''' <summary>
    ''' Fails if GrantTrackingPermissions was never called, because TrackLogOn needs the tracking
    ''' view.
    ''' </summary>
    Public Overrides Sub Check()
      MyBase.Check()
      If myTrackingView Is Nothing Then
        Throw New CheckFailureException("You must assign at least one permission via SystemUserTable.GrantTrackingPermissions.")
      End If
    End Sub

    ''' <summary>
    ''' Looks up at most one key for the current user name and returns Guid.Empty when no such user
    ''' row exists.
    ''' </summary>
    Public Function GetCurrentUserId(ByVal transaction As IDbTransaction) As Guid
      Dim systemUserIDs() As Guid = FindPrimaryKeys(transaction, SystemUserNameField, _
        SystemUserNameField.GetCurrentUserName, 1, False)

      If systemUserIDs.Length = 0 Then
        Return Guid.Empty
      Else
        Return systemUserIDs(0)
      End If

    End Function

    ''' <summary>
    ''' Runs the lookup without a transaction.
    ''' </summary>
    Public Function GetCurrentUserId() As Guid
      Return GetCurrentUserId(Nothing)
    End Function

  End Class

End Namespace
