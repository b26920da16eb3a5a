' Describes a change-log table, the tables that hang off it, and a per-user "last used" table.
' RowChangeLogTable builds its fields, indexes, a child field-value table and a cleanup procedure
' in its constructor. Create either adds the tables straight to the database or queues them in an
' UpdatePackage. ActivateLogging links a logged table to the log through a link table and a
' RowChangeLogger rule, and Check rebuilds all log permissions from the global role sets and the
' logged tables' own permissions. LastRecentlyUsedRowTable keeps one timestamp per row and system
' user; its Check builds the MERGE procedure that TouchRow later runs, so Check must run before
' TouchRow.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.UpdateActions
Imports MiraRex.ApplicationCreator.RowBasedBusinessRuleTypes
Imports MiraRex.ApplicationCreator.ProcedureTypes

Namespace TableTypes

  Public Class RowChangeLogTable
    Inherits Table

    Public Const DefaultName As String = "RowChangeLog"
    Public Const DefaultFriendlyName As String = "Datensatzänderung"

    Private myFieldValueTable As RowChangeLogFieldValueTable
    Private myMinimumDaysToKeepOnLogDeletion As Integer
    Private myDeleteOldRowChangeLogEntriesProcedure As DeleteOldRowChangeLogEntriesProcedure

    ''' <summary>
    ''' Shared body of the constructor. A negative retention throws, while zero is accepted. Fields
    ''' are created first because the indexes below refer to them. The field-value table and the
    ''' cleanup procedure are built last and receive this fully built table.
    ''' </summary>
    Private Sub NewInternal(package As UpdatePackage, parent As Table, minimumDaysToKeepOnLogDeletion As Integer)

      If minimumDaysToKeepOnLogDeletion < 0 Then
        Throw New ArgumentOutOfRangeException("minimumDaysToKeepOnLogDeletion")
      End If

      FriendlyName = DefaultFriendlyName
      ManyRowsExpected = True
      myMinimumDaysToKeepOnLogDeletion = minimumDaysToKeepOnLogDeletion

      ' The parent is optional; without it the log is one flat list, and the second and fourth
      ' indexes start directly with the change number or time.
      If parent IsNot Nothing Then
        myParentField = New ReferenceField(parent, False)
        Fields.Add(myParentField)
      End If

      ' The identity number gives each change a unique, increasing order, so the descending
      ' indexes below list the newest change first.
      myChangeNumberField = New IdentityField("ChangeNumber")
      myChangeNumberField.FriendlyName = "Änderungsnummer"
      Fields.Add(myChangeNumberField)

      myChangeTimeField = New DateTimeField("ChangeTime", False, DateTimeField.DateTimeUsage.DateAndTime)
      myChangeTimeField.FriendlyName = "Änderungszeitpunkt"
      Fields.Add(myChangeTimeField)

      mySystemUserNameField = New FieldTypes.SystemUserNameField(FieldTypes.SystemUserNameField.FieldUsage.ServerFilledNotNullable)
      Fields.Add(mySystemUserNameField)

      myChangeTypeField = New RowChangeTypeField("ChangeType", False)
      myChangeTypeField.FriendlyName = "Änderungstyp"
      Fields.Add(myChangeTypeField)

      myLoggedTableNameField = New TableNameField("LoggedTableName", False)
      myLoggedTableNameField.UserInterface = Field.UserInterfaceOption.Hidden
      Fields.Add(myLoggedTableNameField)

      myLoggedTableFriendlyNameField = New StringField("LoggedTableFriendlyName", False, 1, 255)
      myLoggedTableFriendlyNameField.FriendlyName = "Datei"
      Fields.Add(myLoggedTableFriendlyNameField)

      myLoggedRowIdField = New GuidField("LoggedRowId", False)
      myLoggedRowIdField.UserInterface = Field.UserInterfaceOption.Hidden
      Fields.Add(myLoggedRowIdField)

      myLoggedRowDescriptionField = New StringField("LoggedRowDescription", True, 1, 4000)
      myLoggedRowDescriptionField.FriendlyName = "Datensatzbeschreibung"
      Fields.Add(myLoggedRowDescriptionField)

      myLoggedRowReferenceField = New ArbitraryReferenceField("LoggedRowReference", False)
      myLoggedRowReferenceField.FriendlyName = "Geänderter Datensatz"
      Fields.Add(myLoggedRowReferenceField)

      ' Default index: unique because every change number is unique, and it sorts newest first.
      Dim Index = Indexes.Add()
      Index.Unique = True
      Index.Fields.Add(myChangeNumberField, IndexField.IndexFieldOrdering.Descending)
      DefaultIndex = Index

      ' Row-describing index; it stays unique because it contains the unique change number, even
      ' when a parent field leads it.
      Index = Indexes.Add()
      Index.Unique = True
      With Index.Fields
        If myParentField IsNot Nothing Then
          .Add(myParentField)
        End If
        .Add(myChangeNumberField, IndexField.IndexFieldOrdering.Descending)
        .Add(myChangeTimeField, IndexField.IndexFieldOrdering.Descending)
        .Add(myChangeTypeField)
      End With
      RowDescribingIndex = Index

      ' Unique per logged row and change number, so the history of one row can be read newest
      ' first.
      Index = Indexes.Add()
      Index.Unique = True
      With Index.Fields
        .Add(myLoggedRowIdField)
        .Add(myChangeNumberField, IndexField.IndexFieldOrdering.Descending)
      End With

      ' Not unique, so several entries with the same parent and time are allowed; sorted by time
      ' in ascending order.
      Index = Indexes.Add()
      With Index.Fields
        If myParentField IsNot Nothing Then
          .Add(myParentField)
        End If
        .Add(myChangeTimeField)
      End With

      myFieldValueTable = New RowChangeLogFieldValueTable(package, Me)

      ' Users may only read and delete log entries through the UI, never insert or edit them.
      MaxUIOperations = Operations.SelectFromAllTables Or Operations.DeleteFromFirstTable

      myDeleteOldRowChangeLogEntriesProcedure = New ProcedureTypes.DeleteOldRowChangeLogEntriesProcedure(Me)

    End Sub

    ''' <summary>
    ''' Private so that tables are made only through Create, which also registers the field-value
    ''' table and the cleanup procedure.
    ''' </summary>
    Private Sub New(package As UpdatePackage, parent As Table, minimumDaysToKeepOnLogDeletion As Integer)
      MyBase.New(DefaultName)
      NewInternal(package, parent, minimumDaysToKeepOnLogDeletion)
    End Sub

    Public ReadOnly Property MinimumDaysToKeepOnLogDeletion As Integer
      Get
        Return myMinimumDaysToKeepOnLogDeletion
      End Get
    End Property

    ''' <summary>
    ''' When package is Nothing, both tables are added to the database at once; otherwise two
    ''' AddTable actions are queued in the package. A null applicationDescription throws before the
    ''' table is built.
    ''' </summary>
    Public Shared Function Create(applicationDescription As ApplicationDescription, package As UpdatePackage, parent As Table, minimumDaysToKeepOnLogDeletion As Integer) As RowChangeLogTable
      If applicationDescription Is Nothing Then
        Throw New ArgumentNullException("applicationDescription")
      End If
      Dim AlogTable = New RowChangeLogTable(package, parent, minimumDaysToKeepOnLogDeletion)

      If package Is Nothing Then
        applicationDescription.Database.Tables.Add(AlogTable)
        applicationDescription.Database.Tables.Add(AlogTable.FieldValueTable)
      Else
        package.UpdateActions.Add(New AddTable(applicationDescription, AlogTable))
        package.UpdateActions.Add(New AddTable(applicationDescription, AlogTable.FieldValueTable))
      End If

      ' The procedure is added directly in both branches, even when the tables themselves wait in
      ' the package.
      applicationDescription.Database.Procedures.Add(AlogTable.DeleteOldRowChangeLogEntriesProcedure)

      Return AlogTable

    End Function

    ''' <summary>
    ''' Overload with no package and no parent: the tables are added at once, with no parent field.
    ''' </summary>
    Public Shared Function Create(applicationDescription As ApplicationDescription, minimumDaysToKeepOnLogDeletion As Integer) As RowChangeLogTable
      Return Create(applicationDescription, Nothing, Nothing, minimumDaysToKeepOnLogDeletion)
    End Function

    ''' <summary>
    ''' Overload with a package but no parent.
    ''' </summary>
    Public Shared Function Create(applicationDescription As ApplicationDescription, package As UpdatePackage, minimumDaysToKeepOnLogDeletion As Integer) As RowChangeLogTable
      Return Create(applicationDescription, package, Nothing, minimumDaysToKeepOnLogDeletion)
    End Function

    ''' <summary>
    ''' Overload with a parent but no package.
    ''' </summary>
    Public Shared Function Create(applicationDescription As ApplicationDescription, parent As Table, minimumDaysToKeepOnLogDeletion As Integer) As RowChangeLogTable
      Return Create(applicationDescription, Nothing, parent, minimumDaysToKeepOnLogDeletion)
    End Function

    Private myParentField As ReferenceField
    Public ReadOnly Property ParentField As ReferenceField
      Get
        Return myParentField
      End Get
    End Property

    Private myChangeNumberField As IdentityField
    Public ReadOnly Property ChangeNumberField As IdentityField
      Get
        Return myChangeNumberField
      End Get
    End Property

    Private myChangeTimeField As DateTimeField
    Public ReadOnly Property ChangeTimeField As DateTimeField
      Get
        Return myChangeTimeField
      End Get
    End Property

    Private mySystemUserNameField As FieldTypes.SystemUserNameField
    Public ReadOnly Property SystemUserNameField As FieldTypes.SystemUserNameField
      Get
        Return mySystemUserNameField
      End Get
    End Property

    Private myChangeTypeField As RowChangeTypeField
    Public ReadOnly Property ChangeTypeField As RowChangeTypeField
      Get
        Return myChangeTypeField
      End Get
    End Property

    Private myLoggedTableNameField As TableNameField
    Public ReadOnly Property LoggedTableNameField As TableNameField
      Get
        Return myLoggedTableNameField
      End Get
    End Property

    Private myLoggedTableFriendlyNameField As StringField
    Public ReadOnly Property LoggedTableFriendlyNameField As StringField
      Get
        Return myLoggedTableFriendlyNameField
      End Get
    End Property

    Private myLoggedRowIdField As GuidField
    Public ReadOnly Property LoggedRowIdField As GuidField
      Get
        Return myLoggedRowIdField
      End Get
    End Property

    Private myLoggedRowDescriptionField As StringField
    Public ReadOnly Property LoggedRowDescriptionField As StringField
      Get
        Return myLoggedRowDescriptionField
      End Get
    End Property

    Private myLoggedRowReferenceField As ArbitraryReferenceField
    Public ReadOnly Property LoggedRowReferenceField As ArbitraryReferenceField
      Get
        Return myLoggedRowReferenceField
      End Get
    End Property


    Public ReadOnly Property FieldValueTable As RowChangeLogFieldValueTable
      Get
        Return myFieldValueTable
      End Get
    End Property

    ''' <summary>
    ''' These roles are only read in Check, so changes take effect the next time Check runs.
    ''' </summary>
    Public ReadOnly Property GlobalLogReaderRoles As New HashSet(Of Role)

    Public ReadOnly Property GlobalLogDeleterRoles As New HashSet(Of Role)

    ''' <summary>
    ''' Creates one link table per logged table. Without a package it goes straight into the logged
    ''' table's parent collection; with one, an AddTable action is queued using the parent's parent
    ''' as the application description.
    ''' </summary>
    Public Function ActivateLogging(package As UpdatePackage, table As Table, filter As IRowChangeLogFilter) As RowChangeLogLinkTable

      If table Is Nothing Then
        Throw New ArgumentNullException("table")
      End If
      ' The log's own three table types are rejected, so logging is never attached to the log
      ' itself.
      If TypeOf table Is RowChangeLogTable OrElse TypeOf table Is RowChangeLogFieldValueTable OrElse TypeOf table Is RowChangeLogLinkTable Then
        Throw New ArgumentException("table must not be a RowChangeLogTable or RowChangeLogFieldValueTable or RowChangeLogLinkTable", "table")
      End If

      Dim LinkTable = New RowChangeLogLinkTable(Me, table)
      If package Is Nothing Then
        table.Parent.Tables.Add(LinkTable)
      Else
        package.UpdateActions.Add(New AddTable(table.Parent.Parent, LinkTable))
      End If
      ' The logger rule is attached to the table at once, even when the link table is only queued
      ' in a package.
      table.RowBasedBusinessRules.Add(New RowChangeLogger(Me, LinkTable, filter))

      Return LinkTable
    End Function

    ''' <summary>
    ''' CType(Nothing, IRowChangeLogFilter) makes the call resolve to the single-table function
    ''' rather than back to this ParamArray overload. An exception stops the loop, and tables
    ''' already handled keep their logging.
    ''' </summary>
    Public Sub ActivateLogging(package As UpdatePackage, ParamArray tables() As Table)
      For Each table In tables
        ActivateLogging(package, table, CType(Nothing, IRowChangeLogFilter))
      Next
    End Sub

    Public Function ActivateLogging(table As Table, filter As IRowChangeLogFilter) As RowChangeLogLinkTable
      Return ActivateLogging(Nothing, table, filter)
    End Function

    ''' <summary>
    ''' Same loop as above with no package, so each link table is added to the database at once.
    ''' </summary>
    Public Sub ActivateLogging(ParamArray tables() As Table)
      For Each table In tables
        ActivateLogging(Nothing, table, CType(Nothing, IRowChangeLogFilter))
      Next
    End Sub

    ''' <summary>
    ''' A package is required, since removing a link table is only done through a queued RemoveTable
    ''' action. An empty or missing array throws ArgumentNullException. Each table must carry a
    ''' RowChangeLogger, and only the first one found is removed. An error partway through leaves
    ''' the earlier tables already unlinked.
    ''' </summary>
    Public Shared Sub RemoveLogging(package As UpdatePackage, ParamArray tables As Table())
      If package Is Nothing Then
        Throw New ArgumentNullException("package")
      End If
      If tables Is Nothing OrElse tables.Length = 0 Then
        Throw New ArgumentNullException("tables")
      End If

      For Each table In tables
        If table Is Nothing Then
          Throw New ArgumentException("tables must not contain empty elements.", "tables")
        End If
        Dim Logger = table.RowBasedBusinessRules.FindFirst(Of RowChangeLogger)()
        If Logger Is Nothing Then
          Throw New ArgumentException(String.Concat("Table ", table.Name, " is not logged."), "tables")
        End If

        ' The link table comes from the logger, so it is queued for removal before the rule that
        ' holds it is detached.
        package.UpdateActions.Add(New RemoveTable(Logger.LinkTable))
        table.RowBasedBusinessRules.Remove(Logger)

      Next

    End Sub


    Public ReadOnly Property DeleteOldRowChangeLogEntriesProcedure As DeleteOldRowChangeLogEntriesProcedure
      Get
        Return myDeleteOldRowChangeLogEntriesProcedure
      End Get
    End Property

    ''' <summary>
    ''' Rebuilds all log permissions from scratch on each call: the edit views are cleared, then
    ''' granted again from the role sets and the logged tables.
    ''' </summary>
    Public Overrides Sub Check()
      MyBase.Check()

      ' The field-value table gets read rights but no delete rights here.
      AddEditView.Permissions.Clear()
      FieldValueTable.AddEditView.Permissions.Clear()
      For Each ReaderRole In GlobalLogReaderRoles
        EditView.Permissions.Grant(ReaderRole, Operations.SelectFromAllTables)
        FieldValueTable.EditView.Permissions.Grant(ReaderRole, Operations.SelectFromAllTables)
      Next
      For Each DeleterRole In GlobalLogDeleterRoles
        EditView.Permissions.Grant(DeleterRole, Operations.DeleteFromFirstTable)
      Next

      ' Each reference to this table that comes from a link table leads back to one logged table,
      ' whose permissions decide who may write log entries.
      For Each LogRefField As ReferenceField In FindDetailReferences(False)

        Dim LinkTable = TryCast(LogRefField.Parent, RowChangeLogLinkTable)

        If LinkTable IsNot Nothing Then 'Nicht Kinder der Historientabelle

          LinkTable.AddEditView.Permissions.Clear()

          For Each ReaderRole In GlobalLogReaderRoles
            LinkTable.EditView.Permissions.Grant(ReaderRole, Operations.SelectFromAllTables)
          Next
          For Each DeleterRole In GlobalLogDeleterRoles
            LinkTable.EditView.Permissions.Grant(DeleterRole, Operations.DeleteFromFirstTable)
          Next

          ' Write rights follow the logged table's own rights. A role with only Insert may insert
          ' into the link table and the log table. A role with only Delete may insert into the log
          ' table and the field-value table. A role with Update may insert into all three.
          For Each MasterPermission In LinkTable.ChangeLoggedRowField.MasterTable.EditView.Permissions
            Dim Insert = MasterPermission.PermissionSet(Operations.InsertIntoFirstTable)
            Dim Update = MasterPermission.PermissionSet(Operations.UpdateFirstTable)
            Dim Delete = MasterPermission.PermissionSet(Operations.DeleteFromFirstTable)
            If Insert Or Update Then
              LinkTable.EditView.Permissions.Grant(MasterPermission.Role, Operations.InsertIntoFirstTable)
            End If
            If Insert Or Update Or Delete Then
              EditView.Permissions.Grant(MasterPermission.Role, Operations.InsertIntoFirstTable)
            End If
            If Update Or Delete Then
              FieldValueTable.EditView.Permissions.Grant(MasterPermission.Role, Operations.InsertIntoFirstTable)
            End If
          Next
        End If

      Next

      ' Only deleter roles may run the cleanup procedure; as with the LRU procedure, a run is
      ' granted through SelectFromAllTables.
      DeleteOldRowChangeLogEntriesProcedure.Permissions.Clear()
      For Each DeleterRole In GlobalLogDeleterRoles
        myDeleteOldRowChangeLogEntriesProcedure.Permissions.Grant(DeleterRole, Operations.SelectFromAllTables)
      Next

    End Sub

    Public Overrides ReadOnly Property IsInfrastructureTable As Boolean
      Get
        Return True
      End Get
    End Property

    Public Property RowChangeLoggingEnabled As Boolean = True

    ''' <summary>
    ''' Timestamp given to the scope's first update package.
    ''' </summary>
    Private Const ChangeTimeIndexAddedTime As Date = #5/18/2023 1:40:00 PM#

    ''' <summary>
    ''' The scope uses a fixed GUID, and the Contains check means it and its first package are added
    ''' only once, however often this runs.
    ''' </summary>
    Public Overrides Sub RegisterVersioningScopes(application As ApplicationDescription)
      MyBase.RegisterVersioningScopes(application)

      If application Is Nothing Then
        Throw New ArgumentNullException("application")
      End If

      Dim scopeId = New Guid("{8548C0B2-5565-40E3-B6A8-9A6F7AB38F70}")
      If Not application.VersioningScopes.Contains(scopeId) Then
        Dim scope = New VersioningScope(scopeId, "RowChangeLogTable")
        application.VersioningScopes.Add(scope)

        Dim initialDeployment = scope.UpdatePackages.Add(New UpdatePackage(ChangeTimeIndexAddedTime))

      End If

    End Sub

  End Class

#Region "LastRecentlyUsedRowTable"

  ''' <summary>
  ''' Stores, per system user and parent row, the time that row was last used. The name is "Lru"
  ''' followed by the parent table's name.
  ''' </summary>
  Public Class LastRecentlyUsedRowTable
    Inherits Table

    'MISC: Tabelle 'LastRecentlyUsedRow'
    '------------------------------------------

    Public Class TouchRowProcedure
      Inherits Procedure

      ''' <summary>
      ''' ActionOnly procedure; its parameters and SQL stay empty until Complete runs.
      ''' </summary>
      Friend Sub New(name As String)
        MyBase.New(name, ProcedureUsage.ActionOnly)
      End Sub

      ''' <summary>
      ''' Rebuilds the single input parameter and the SQL on each call. The SQL looks up the calling
      ''' login's user ID, then updates or inserts the timestamp for that row and user. If no user
      ''' matches SYSTEM_USER, nothing is written.
      ''' </summary>
      Friend Sub Complete(lruTable As LastRecentlyUsedRowTable)
        If lruTable Is Nothing Then
          Throw New ArgumentNullException("lruTable")
        End If
        Parameters.Clear()
        Parameters.Add(lruTable.ParentTableReferenceField, Data.ParameterDirection.Input)

        ' Placeholders: {0} newline, {1} the system user visibility view, {2} its user-name
        ' column, {3} this table, {4} parameter name, {5} parent column, {6} user column, {7}
        ' timestamp column. The MERGE key (parent, user) matches the unique import index, so each
        ' pair has at most one row.
        Text = String.Format("DECLARE  @SystemUser UNIQUEIDENTIFIER;{0}{0}BEGIN TRANSACTION;{0}{0}SELECT   @SystemUser = ID{0}FROM     {1}{0}WHERE    {2} = SYSTEM_USER;{0}{0}IF @SystemUser IS NOT NULL{0}         BEGIN{0}{0}         MERGE    {3} AS Target{0}                  USING (SELECT @{4}, @SystemUser) AS Source ({5}, SystemUser){0}                  ON (Target.{5} = Source.{5} AND Target.{6} = Source.SystemUser){0}         WHEN MATCHED THEN{0}                  UPDATE SET {7} = GETDATE(){0}         WHEN NOT MATCHED THEN{0}                  INSERT({5}, {6}, {7}) VALUES(@{4}, @SystemUser, GETDATE());{0}{0}         END{0}{0}COMMIT TRANSACTION;", Environment.NewLine, SqlServer.SqlScriptCreator.GetVisibilityViewName(lruTable.mySystemUserReferenceField.MasterTable), DirectCast(lruTable.mySystemUserReferenceField.MasterTable, SystemUserTable).SystemUserNameField.Name, SqlServer.SqlScriptCreator.GetTableSource(lruTable, SqlServer.ISqlServerCondition.FieldSource.NativeTable), Parameters(0).Name, lruTable.ParentTableReferenceField.Name, lruTable.SystemUserReferenceField.Name, lruTable.LruTimestampField.Name)
      End Sub

    End Class

    Public Sub New(parentTable As MiraRex.ApplicationCreator.Table, systemUserTable As SystemUserTable, autoTouchOnInsert As Boolean, autoTouchOnUpdate As Boolean)
      MyBase.New("Lru" & parentTable.Name)

      If systemUserTable Is Nothing Then
        Throw New ArgumentNullException("systemUserTable")
      End If
      ManyRowsExpected = True
      MaxUIOperations = Operations.SelectFromAllTables
      FriendlyName = "Zuletzt verwendet: " & parentTable.FriendlyName

      ' Both references are one-to-many from their master tables and read-only in the UI, because
      ' values are only written by the touch procedure.
      myParentTableReferenceField = New ReferenceField(parentTable, False, FieldTypes.ReferenceField.ReferenceType.OneToMany, True)
      myParentTableReferenceField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
      Fields.Add(myParentTableReferenceField)

      mySystemUserReferenceField = New ReferenceField(systemUserTable, False, FieldTypes.ReferenceField.ReferenceType.OneToMany, True)
      mySystemUserReferenceField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
      Fields.Add(mySystemUserReferenceField)

      myLruTimestampField = New DateTimeField("LruTimestamp", False, FieldTypes.DateTimeField.DateTimeUsage.DateAndTime)
      myLruTimestampField.FriendlyName = "Zuletzt verwendet am"
      myLruTimestampField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
      Fields.Add(myLruTimestampField)

      With Indexes
        ' Default and row-describing index: groups rows by user and lists the most recently used
        ' first, for example a row touched today before one touched yesterday.
        With .Add()
          .Fields.Add(mySystemUserReferenceField)
          .Fields.Add(myLruTimestampField, IndexField.IndexFieldOrdering.Descending)
          .Fields.Add(myParentTableReferenceField)
          .Unique = True
          .SetDefault()
          .SetRowDescribing()
        End With
        ' Unique (parent, user) pair: one row per row and user, which is the same key the MERGE
        ' matches on.
        With .Add()
          .Fields.Add(myParentTableReferenceField)
          .Fields.Add(mySystemUserReferenceField)
          .Unique = True
          .SetImportIndex()
        End With
      End With

      ' A touch rule goes onto the parent table only when at least one flag is set; with both
      ' False, rows are only touched through TouchRow.
      If autoTouchOnInsert Or autoTouchOnUpdate Then
        myParentTableReferenceField.MasterTable.RowBasedBusinessRules.Add(New TouchLastRecentlyUsedRow(Me, autoTouchOnInsert, autoTouchOnUpdate))
      End If

    End Sub

    Private myParentTableReferenceField As ReferenceField
    Public ReadOnly Property ParentTableReferenceField As ReferenceField
      Get
        Return myParentTableReferenceField
      End Get
    End Property

    Private mySystemUserReferenceField As ReferenceField
    Public ReadOnly Property SystemUserReferenceField As ReferenceField
      Get
        Return mySystemUserReferenceField
      End Get
    End Property

    Private myLruTimestampField As DateTimeField
    Public ReadOnly Property LruTimestampField As DateTimeField
      Get
        Return myLruTimestampField
      End Get
    End Property

    Public Overrides ReadOnly Property IsInfrastructureTable As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Each call replaces the procedure: the previous one is removed from the parent's procedures
    ''' before the new one is added, so repeated checks never leave two copies.
    ''' </summary>
    Public Overrides Sub Check()
      MyBase.Check()

      If myTouchRowProcedure IsNot Nothing Then
        Parent.Procedures.Remove(myTouchRowProcedure)
      End If
      myTouchRowProcedure = New TouchRowProcedure("LruTouch" & ParentTableReferenceField.MasterTable.Name & "Row")
      myTouchRowProcedure.Complete(Me)
      Parent.Procedures.Add(myTouchRowProcedure)

      ' Only roles that may read the parent table get read access here and may run the touch
      ' procedure.
      Dim EditPermissions = AddEditView.Permissions
      Dim ProcedurePermissions = myTouchRowProcedure.Permissions
      EditPermissions.Clear()
      For Each MasterPermission In ParentTableReferenceField.MasterTable.EditView.Permissions
        If MasterPermission.PermissionSet(Operations.SelectFromAllTables) Then
          EditPermissions.Grant(MasterPermission.Role, Operations.SelectFromAllTables)
          ProcedurePermissions.Grant(MasterPermission.Role, Operations.SelectFromAllTables)
        End If
      Next

    End Sub

    ''' <summary>
    ''' Guid.Empty is rejected as if it were a missing key. The procedure runs inside the caller's
    ''' transaction, with the parent key as its only parameter. It uses the procedure built by the
    ''' last Check.
    ''' </summary>
    Public Sub TouchRow(transaction As IDbTransaction, parentTablePrimaryKey As Guid)
      If parentTablePrimaryKey = Guid.Empty Then
        Throw New ArgumentNullException("parentTablePrimaryKey")
      End If
      With New DataAccessorTypes.ProcedureAccessor(myTouchRowProcedure)
        .ExecuteProcedure(transaction, parentTablePrimaryKey)
      End With
    End Sub

    Private myTouchRowProcedure As TouchRowProcedure

  End Class

#End Region

End Namespace
