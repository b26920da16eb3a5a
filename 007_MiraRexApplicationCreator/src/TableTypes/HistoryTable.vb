' Builds an audit trail for another table. Constructing a HistoryTable registers it and a nested
' detail table next to the base table, either directly or through an update package, and adds an
' interceptor to the base table's row-based business rules. When modified base rows are saved, the
' interceptor writes one history row for each changed row (base reference, time, server-filled
' user name). It also writes one detail row for each column whose value changed, holding the
' field's friendly name and the formatted old and new values. Check copies the base table's select
' and update grants onto both tables as select and insert rights, then revokes update, delete and
' import from every defined role.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.UpdateActions

Namespace TableTypes

  Public Class HistoryTable
    Inherits Table

    Private myBaseTable As Table
    Private myBaseTableReferenceField As ReferenceField
    Private myTimeField As DateTimeField
    Private myUserNameField As SystemUserNameField
    Private myDetailTable As HistoryDetailTable

    ''' <summary>
    ''' Without an update package, this table and its detail table are added straight to the base
    ''' table's parent table collection.
    ''' </summary>
    Public Sub New(ByVal baseTable As Table)
      MyBase.New(baseTable.Name & "History")
      NewInternal(baseTable, Nothing)
    End Sub

    ''' <summary>
    ''' With an update package, both tables are queued as AddTable actions instead of changing the
    ''' definition at once.
    ''' </summary>
    Public Sub New(ByVal baseTable As Table, ByVal updatePackage As UpdatePackage)
      MyBase.New(baseTable.Name & "History")
      NewInternal(baseTable, updatePackage)
    End Sub

    ''' <summary>
    ''' The base table must already have a Parent, and a Parent.Parent when a package is given,
    ''' because registration uses them before any field is built. Example: a base table named
    ''' "Order" gives "OrderHistory" here and "OrderHistoryDetail" for the detail table.
    ''' </summary>
    Private Sub NewInternal(ByVal baseTable As Table, ByVal updatePackage As UpdatePackage)
      myBaseTable = baseTable
      FriendlyName = baseTable.FriendlyName & " - Historie"
      ManyRowsExpected = True
      MaxUIOperations = Operations.SelectFromAllTables

      If updatePackage Is Nothing Then
        baseTable.Parent.Tables.Add(Me)
      Else
        updatePackage.UpdateActions.Add(New AddTable(baseTable.Parent.Parent, Me))
      End If

      ' A one-to-many reference named after the base table, so one base row can collect many
      ' history rows.
      myBaseTableReferenceField = New ReferenceField(baseTable.Name, False, baseTable, ReferenceField.ReferenceType.OneToMany, True)
      myBaseTableReferenceField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly ' Model reference
      Fields.Add(myBaseTableReferenceField)

      myTimeField = New DateTimeField("Time", False)
      myTimeField.FriendlyName = "Zeitpunkt"
      myTimeField.Usage = DateTimeField.DateTimeUsage.DateAndTime
      myTimeField.FormatString = "G" ' DateTime
      myTimeField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
      Fields.Add(myTimeField)

      ' The user name is server-filled and not nullable, so the interceptor never sets it itself.
      myUserNameField = New SystemUserNameField( _
        SystemUserNameField.FieldUsage.ServerFilledNotNullable)
      Fields.Add(myUserNameField)

      ' The uniqueness of base row, time and user name is what the interceptor's wait loop
      ' protects before it inserts a history row.
      With Indexes.Add()
        .Fields.Add(myBaseTableReferenceField)
        .Fields.Add(myTimeField, IndexField.IndexFieldOrdering.Descending)
        .Fields.Add(myUserNameField)
        .Unique = True ' User+DateTime can only appear once
        .SetDefault()
        .SetRowDescribing()
      End With

      ' Created after this table's fields and index exist, because the detail table's reference
      ' field points at this table and reads its Name and FriendlyName.
      myDetailTable = New HistoryDetailTable(Me, updatePackage)

      ' Hooking into the base table's rules is what makes every save of the base table pass
      ' through the interceptor.
      baseTable.RowBasedBusinessRules.Add(New HistoryBeforeSaveInterceptor(Me))
    End Sub

    Public ReadOnly Property BaseTable() As Table
      Get
        Return myBaseTable
      End Get
    End Property

    Public ReadOnly Property BaseTableReferenceField() As ReferenceField
      Get
        Return myBaseTableReferenceField
      End Get
    End Property

    Public ReadOnly Property TimeField() As DateTimeField
      Get
        Return myTimeField
      End Get
    End Property

    Public ReadOnly Property UserNameField() As SystemUserNameField
      Get
        Return myUserNameField
      End Get
    End Property

    Public ReadOnly Property DetailTable() As HistoryDetailTable
      Get
        Return myDetailTable
      End Get
    End Property

    ''' <summary>
    ''' Grants are mirrored first and revokes run last, so a role ends with select and insert only.
    ''' Example: a role with UpdateFirstTable on the base edit view gets InsertIntoFirstTable on
    ''' both history tables, and any update, delete or import right it held there is removed.
    ''' </summary>
    Public Overrides Sub Check()
      MyBase.Check()

      For Each grantedRole As Role In BaseTable.EditView.Permissions.GrantedRoles(Operations.SelectFromAllTables)
        AddEditView().Permissions.Grant(grantedRole, Operations.SelectFromAllTables)
        myDetailTable.AddEditView().Permissions.Grant(grantedRole, Operations.SelectFromAllTables)
      Next

      For Each grantedRole As Role In BaseTable.EditView.Permissions.GrantedRoles(Operations.UpdateFirstTable)
        AddEditView().Permissions.Grant(grantedRole, Operations.InsertIntoFirstTable)
        myDetailTable.AddEditView().Permissions.Grant(grantedRole, Operations.InsertIntoFirstTable)
      Next

      For Each definedRole As Role In Parent.Parent.Roles
        AddEditView().Permissions.Revoke(definedRole, Operations.UpdateFirstTable Or Operations.DeleteFromFirstTable Or Operations.ImportIntoFirstTable)
        myDetailTable.AddEditView().Permissions.Revoke(definedRole, Operations.UpdateFirstTable Or Operations.DeleteFromFirstTable Or Operations.ImportIntoFirstTable)
      Next

    End Sub

    Public Overrides ReadOnly Property AlwaysDeleteOnMerge() As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
      Get
        Return True
      End Get
    End Property

#Region "HistoryDetailTable"

    ''' <summary>
    ''' Holds one row per changed field for each history row.
    ''' </summary>
    Public Class HistoryDetailTable
      Inherits Table

      ''' <summary>
      ''' These lengths become the StringField maximums; the interceptor truncates names and values
      ''' to them before storing.
      ''' </summary>
      Public Const MaxFriendlyFieldNameLength As Integer = 128
      Public Const MaxValueFieldLength As Integer = 1000

      Private myHistoryTableReferenceField As ReferenceField
      Private myFriendlyFieldNameField As StringField
      Private myPreviousContentField As StringField
      Private myNewContentField As StringField

      Friend Sub New(ByVal historyTable As HistoryTable, ByVal updatePackage As UpdatePackage)
        MyBase.New(historyTable.Name & "Detail")

        FriendlyName = historyTable.BaseTable.FriendlyName & " - Historiedetail"
        ManyRowsExpected = True
        MaxUIOperations = Operations.SelectFromAllTables

        If updatePackage Is Nothing Then
          historyTable.Parent.Tables.Add(Me)
        Else
          updatePackage.UpdateActions.Add(New AddTable(historyTable.Parent.Parent, Me))
        End If

        ' Links each detail row to its history row, one history row to many details.
        myHistoryTableReferenceField = New ReferenceField(historyTable.Name, False, historyTable, ReferenceField.ReferenceType.OneToMany, True)
        myHistoryTableReferenceField.FriendlyName = historyTable.FriendlyName
        myHistoryTableReferenceField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
        Fields.Add(myHistoryTableReferenceField)

        myFriendlyFieldNameField = New StringField("FieldName", False, 1, MaxFriendlyFieldNameLength)
        myFriendlyFieldNameField.FriendlyName = "Feldname"
        myFriendlyFieldNameField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
        Fields.Add(myFriendlyFieldNameField)

        ' SetValue writes DBNull into this field and into the new-content field when a value is
        ' null or formats to an empty string.
        myPreviousContentField = New StringField("PreviousContent", True, 1, MaxValueFieldLength)
        myPreviousContentField.FriendlyName = "Vorheriger Feldinhalt"
        myPreviousContentField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
        Fields.Add(myPreviousContentField)

        myNewContentField = New StringField("NewContent", True, 1, MaxValueFieldLength)
        myNewContentField.FriendlyName = "Neuer Feldinhalt"
        myNewContentField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
        Fields.Add(myNewContentField)

        ' A field name can appear only once per history row, which matches the interceptor writing
        ' at most one detail row per changed column.
        With Indexes.Add()
          .Fields.Add(myHistoryTableReferenceField)
          .Fields.Add(myFriendlyFieldNameField)
          .Unique = True
          .SetDefault()
          .SetRowDescribing()
        End With
      End Sub

      Public ReadOnly Property HistoryTableReferenceField() As ReferenceField
        Get
          Return myHistoryTableReferenceField
        End Get
      End Property

      Public ReadOnly Property FriendlyFieldNameField() As StringField
        Get
          Return myFriendlyFieldNameField
        End Get
      End Property

      Public ReadOnly Property PreviousContentField() As StringField
        Get
          Return myPreviousContentField
        End Get
      End Property

      Public ReadOnly Property NewContentField() As StringField
        Get
          Return myNewContentField
        End Get
      End Property

      Public Overrides ReadOnly Property AlwaysDeleteOnMerge() As Boolean
        Get
          Return True
        End Get
      End Property

      Public Overrides ReadOnly Property IsInfrastructureTable() As Boolean
        Get
          Return True
        End Get
      End Property

    End Class

#End Region

#Region "HistoryBeforeSaveInterceptor"

    ''' <summary>
    ''' Registered on the base table by HistoryTable, and fills the history and detail tables inside
    ''' the save transaction of the base table.
    ''' </summary>
    Friend Class HistoryBeforeSaveInterceptor
      Inherits RowBasedBusinessRuleBase

      Private myHistoryTable As HistoryTable

      Friend Sub New(ByVal historyTable As HistoryTable)
        If historyTable Is Nothing Then Throw New ArgumentNullException("historyTable")
        myHistoryTable = historyTable
      End Sub

      ''' <summary>
      ''' Keeps the leading characters. Example: a 1500-character value with maxLength 1000 keeps
      ''' its first 1000 characters.
      ''' </summary>
      Private Function CutString(ByVal s As String, ByVal maxLength As Integer) As String
        If s.Length > maxLength Then
          Return s.Substring(0, maxLength)
        Else
          Return s
        End If
      End Function

      ''' <summary>
      ''' DBNull stays DBNull. Any other value is formatted by the source field within the
      ''' transaction and then cut to the target length. An empty result is also stored as DBNull,
      ''' so empty and null values look the same in history.
      ''' </summary>
      Private Sub SetValue(ByVal transaction As IDbTransaction, ByVal row As DataRow, ByVal sourceField As Field, ByVal targetField As StringField, ByVal value As Object)

        If Convert.IsDBNull(value) Then
          row(targetField.Name) = DBNull.Value
        Else
          Dim valueString As String = CutString(sourceField.FormatValue(transaction, value), targetField.MaxLength)
          If String.IsNullOrEmpty(valueString) Then
            row(targetField.Name) = DBNull.Value
          Else
            row(targetField.Name) = valueString
          End If
        End If

      End Sub

      ''' <summary>
      ''' Only rows in the Modified state are recorded; added and deleted rows produce no history.
      ''' </summary>
      Public Overrides Sub InterceptBeforeSave(ByVal args As InterceptionArgs)
        Dim historyAccessor As DataAccessor = Nothing
        Dim historyRow As DataRow
        Dim historyDetailAccessor As DataAccessor = Nothing
        Dim historyDetailRow As DataRow

        ' One timestamp is taken per save and shared by all changed rows, unless a collision
        ' forces a new one.
        Dim currentTime As DateTime = DateTime.Now

        Dim oldValue, newValue As Object
        Dim changedField As Field

        For Each changedRow As DataRow In args.ChangedRows
          If changedRow.RowState = DataRowState.Modified Then
            ' Accessors are created lazily on the first modified row, so saves without
            ' modifications touch neither history table.
            If historyAccessor Is Nothing Then
              historyAccessor = New DataAccessor(args.Accessor.DbFactory, myHistoryTable.EditView)
              historyDetailAccessor = New DataAccessor(args.Accessor.DbFactory, myHistoryTable.DetailTable.EditView)
            End If

            ' maybe in the future we need to call explicit current time function
            While myHistoryTable.FindPrimaryKeys(args.Transaction,
              New Field() {myHistoryTable.BaseTableReferenceField, myHistoryTable.TimeField, myHistoryTable.UserNameField},
              New Object() {changedRow("ID"), currentTime, SystemUserNameField.GetCurrentUserName()}, 0, False).Length > 0

              ' If a history row with the same base ID, time and current user name already exists,
              ' for example after two saves within one clock tick, the loop waits 100 ms and takes
              ' a new time until the unique index would be satisfied.
              System.Threading.Thread.Sleep(100)
              currentTime = DateTime.Now

            End While

            ' Only the base ID and time are set; the user name is left to the server-filled field.
            historyRow = historyAccessor.AddNewRow
            historyRow(myHistoryTable.BaseTableReferenceField.Name) = changedRow("ID")
            historyRow(myHistoryTable.TimeField.Name) = currentTime

            ' Every column is compared with its Original version. Nothing is turned into DBNull so
            ' that AreValuesEqual compares nulls consistently.
            For Each column As DataColumn In changedRow.Table.Columns
              newValue = changedRow(column)
              If newValue Is Nothing Then newValue = DBNull.Value
              oldValue = changedRow.Item(column, DataRowVersion.Original)
              If oldValue Is Nothing Then oldValue = DBNull.Value

              If Not Field.AreValuesEqual(oldValue, newValue) Then
                ' The column name is used to look up the Field of the table being saved, which
                ' supplies its friendly name and value formatting.
                changedField = args.TableToSave.Fields.Item(column.ColumnName)

                historyDetailRow = historyDetailAccessor.AddNewRow
                ' Uses the ID the unsaved history row already holds, so details can be linked
                ' before anything is written.
                historyDetailRow(myHistoryTable.DetailTable.HistoryTableReferenceField.Name) = historyRow("ID")
                historyDetailRow(myHistoryTable.DetailTable.FriendlyFieldNameField.Name) = CutString(changedField.FriendlyName, myHistoryTable.DetailTable.FriendlyFieldNameField.MaxLength)
                SetValue(args.Transaction, historyDetailRow, changedField, myHistoryTable.DetailTable.PreviousContentField, oldValue)
                SetValue(args.Transaction, historyDetailRow, changedField, myHistoryTable.DetailTable.NewContentField, newValue)
              End If
            Next

          End If
        Next

        ' History rows are saved before their details because the details reference them. Both use
        ' the caller's transaction, so they commit or roll back with the base save. Both tables
        ' are then reported as modified by business rules.
        If Not historyAccessor Is Nothing Then
          historyAccessor.SaveData(args.Transaction, True)
          historyDetailAccessor.SaveData(args.Transaction, True)
          args.Accessor.TablesModifiedByBusinessRules.Include(myHistoryTable)
          args.Accessor.TablesModifiedByBusinessRules.Include(myHistoryTable.DetailTable)
        End If

      End Sub

    End Class

#End Region

  End Class

End Namespace
