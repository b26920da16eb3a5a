' Copies one table row, found by its primary key, into a new row, then recursively copies its
' detail rows through every detail reference that has a DetailView and whose table passes the
' permission check, pointing each copy at its new parent. DuplicateRow checks permission, resets
' counters and accessor caches, picks a transaction (none, the caller's, or an owned one it
' commits or rolls back), then hands off to DuplicateRowInternal, which reads, writes and recurses
' depth-first. Parse walks the same detail-reference tree without touching data. Both walks raise
' enter/leave events whose EnterTableEventArgs.Allow lets a listener skip a subtree. Abort sets a
' flag checked between steps, and a busy flag blocks setters and re-entrant calls during a run.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.HintTypes

Public Class RowDuplicator
    ''' <summary>
    ''' Both arguments are required; Guid.Empty is rejected as if it were Nothing, so a row keyed by
    ''' the empty Guid can never be duplicated.
    ''' </summary>
    Public Sub New(ByVal table As Table, ByVal sourcePrimaryKey As Guid)
        MyBase.New()
        If table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If
        If sourcePrimaryKey.Equals(Guid.Empty) Then
            Throw New ArgumentNullException("sourcePrimaryKey")
        End If
        Me._Table = table
        Me._SourcePrimaryKey = sourcePrimaryKey
    End Sub

    ''' <summary>
    ''' Raised when RowsToDuplicate is reset, when it is set to 1 for the root row, and each time
    ''' loaded detail rows are added to it.
    ''' </summary>
    Public Event RowsToDuplicateChanged As EventHandler
    Protected Sub OnRowsToDuplicateChanged()
        RaiseEvent RowsToDuplicateChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Raised when RowsDuplicated is reset and after each saved copy.
    ''' </summary>
    Public Event RowsDuplicatedChanged As EventHandler
    Protected Sub OnRowsDuplicatedChanged()
        RaiseEvent RowsDuplicatedChanged(Me, EventArgs.Empty)
    End Sub

    Public Event EnterTableParsing As EventHandler(Of EnterTableEventArgs)
    Protected Sub OnEnterTableParsing(ByVal e As EnterTableEventArgs)
        RaiseEvent EnterTableParsing(Me, e)
    End Sub

    Public Event LeaveTableParsing As EventHandler(Of LeaveTableEventArgs)
    Protected Sub OnLeaveTableParsing(ByVal e As LeaveTableEventArgs)
        RaiseEvent LeaveTableParsing(Me, e)
    End Sub

    Public Event EnterTableDuplicating As EventHandler(Of EnterTableEventArgs)
    Protected Sub OnEnterTableDuplicating(ByVal e As EnterTableEventArgs)
        RaiseEvent EnterTableDuplicating(Me, e)
    End Sub

    Public Event LeaveTableDuplicating As EventHandler(Of LeaveTableEventArgs)
    Protected Sub OnLeaveTableDuplicating(ByVal e As LeaveTableEventArgs)
        RaiseEvent LeaveTableDuplicating(Me, e)
    End Sub

    ''' <summary>
    ''' Depth-first walk of the detail-reference tree. detailReferenceField is Nothing only for the
    ''' root call; otherwise the event args carry the reference and its Parent table. Children are
    ''' those detail references with a DetailView whose Parent table passes
    ''' CurrentUserMayDuplicateRow, sorted by table friendly name and then reference friendly name.
    ''' </summary>
    Private Sub ParseInternal(ByVal sourceTable As Table, ByVal detailReferenceField As ReferenceField)
        If Not Me.myAborted Then
            Dim currentTableEventArgs As EnterTableEventArgs
            If detailReferenceField Is Nothing Then
                currentTableEventArgs = New EnterTableEventArgs(sourceTable)
            Else
                currentTableEventArgs = New EnterTableEventArgs(detailReferenceField)
            End If
            Me.OnEnterTableParsing(currentTableEventArgs)
            ' A handler that sets Allow to False prunes this table's subtree, but
            ' LeaveTableParsing still fires for it. Both operands of And are evaluated.
            If currentTableEventArgs.Allow And Not Me.myAborted Then
                For Each ref As ReferenceField In From detailRef In sourceTable.FindDetailReferences(False) Where detailRef.DetailView IsNot Nothing AndAlso CurrentUserMayDuplicateRow(detailRef.Parent, myPermissionMode) Order By detailRef.Parent.FriendlyName, detailRef.FriendlyName
                    Me.ParseInternal(ref.Parent, ref)
                Next
            End If
        End If
        ' Raised even when myAborted was already set, so after Abort each pending frame still
        ' reports leaving while no new table is entered.
        Dim currentTableEventArgs1 As LeaveTableEventArgs
        If detailReferenceField Is Nothing Then
            currentTableEventArgs1 = New EnterTableEventArgs(sourceTable)
        Else
            currentTableEventArgs1 = New EnterTableEventArgs(detailReferenceField)
        End If
        Me.OnLeaveTableParsing(currentTableEventArgs1)
    End Sub

    ''' <summary>
    ''' Stays Guid.Empty until a run returns a new ID. It is reset at the start of DuplicateRow and
    ''' again when an owned transaction is rolled back after Abort.
    ''' </summary>
    Private myTargetPrimaryKey As Guid = Guid.Empty
    Private myPermissionMode As RowDuplicatorPermissionMode = RowDuplicatorPermissionMode.RespectMaxUIPermissionsAndHints
    Private myRowsToDuplicate As Integer
    Private myRowsDuplicated As Integer
    ''' <summary>
    ''' Per-table insert counts for the current run, cleared by DuplicateRow and exposed as a
    ''' snapshot by GetRowsDuplicatedByTable.
    ''' </summary>
    Private myRowsDuplicatedByTable As Dictionary(Of Table, Integer) = New Dictionary(Of Table, Integer)
    Private myAborted As Boolean
    Private myIsBusy As Boolean
    Private myIgnoreArbitraryRestrictions As Boolean
    Private myForceImportMode As Boolean
    ''' <summary>
    ''' True by default, so unless the caller sets UseTransaction to False, DuplicateRow runs inside
    ''' a transaction and opens its own connection when none is supplied.
    ''' </summary>
    Private myUseTransaction As Boolean = True
    ''' <summary>
    ''' Supplies fresh values for the root copy's unique-index fields.
    ''' </summary>
    Private myFieldValueResolver As IFieldValueResolver = New HashtableFieldResolverDictionary
    Private myTransaction As Data.IDbTransaction
    ''' <summary>
    ''' The transaction actually passed to accessors during a run: Nothing, the caller's
    ''' Transaction, or one begun on an owned connection.
    ''' </summary>
    Private myUsedTransaction As Data.IDbTransaction

    ''' <summary>
    ''' Accessors are cached per table for a single DuplicateRow run and cleared at its start and
    ''' end. A cached accessor is emptied with ClearData before reuse, so each table keeps one read
    ''' and one write accessor however often it recurs.
    ''' </summary>
    Private myReadAccessors As Dictionary(Of Table, DataAccessor) = New Dictionary(Of Table, DataAccessor)
    Private myWriteAccessors As Dictionary(Of Table, DataAccessor) = New Dictionary(Of Table, DataAccessor)

    ''' <summary>
    ''' Returns the new row's ID, or Guid.Empty when aborted, vetoed by EnterTableDuplicating, or
    ''' when sourcePrimaryKey finds no row. parentPrimaryKey is used only when detailReferenceField
    ''' is set.
    ''' </summary>
    Private Function DuplicateRowInternal(ByVal sourceTable As Table, ByVal sourcePrimaryKey As Guid, ByVal detailReferenceField As ReferenceField, ByVal parentPrimaryKey As Guid) As Guid
        Dim returnValue As Guid = Guid.Empty

        If Not Me.myAborted Then
            Dim enterArgs As EnterTableEventArgs
            If detailReferenceField Is Nothing Then
                enterArgs = New EnterTableEventArgs(sourceTable)
            Else
                enterArgs = New EnterTableEventArgs(detailReferenceField)
            End If
            Me.OnEnterTableDuplicating(enterArgs)
            If enterArgs.Allow And Not Me.myAborted Then
                Dim readAccessor As DataAccessor
                If Me.myReadAccessors.ContainsKey(sourceTable) Then
                    readAccessor = Me.myReadAccessors(sourceTable)
                    readAccessor.ClearData()
                Else
                    readAccessor = New DataAccessor(sourceTable)
                    readAccessor.IgnoreArbitraryRestrictions = Me.IgnoreArbitraryRestrictions
                    Me.myReadAccessors(sourceTable) = readAccessor
                End If
                ' readRow is Nothing when the key is not found; the write accessor is still
                ' prepared, but nothing is written and the table's detail references are not
                ' visited.
                Dim readRow As Data.DataRow = readAccessor.FindRow(Me.myUsedTransaction, sourcePrimaryKey)

                Dim writeAccessor As DataAccessor
                If Me.myWriteAccessors.ContainsKey(sourceTable) Then
                    writeAccessor = Me.myWriteAccessors(sourceTable)
                    writeAccessor.ClearData()
                Else
                    ' The kind of write accessor is decided once per table per run. AndAlso binds
                    ' tighter than OrElse, so the import-by-import-key accessor is used when
                    ' ForceImportMode is set, or when a hint exists with UseImportAccessor. A hint
                    ' also overrides both business-rule switches.
                    Dim duplicatorHint As RowDuplicatorHint = RowDuplicatorHint.Find(sourceTable.Hints)
                    If Me.ForceImportMode OrElse duplicatorHint IsNot Nothing AndAlso duplicatorHint.UseImportAccessor Then
                        writeAccessor = sourceTable.CreateImportByImportKeyAccessor()
                        writeAccessor.IgnoreArbitraryRestrictions = Me.IgnoreArbitraryRestrictions
                    Else
                        writeAccessor = New DataAccessor(sourceTable)
                        writeAccessor.IgnoreArbitraryRestrictions = Me.IgnoreArbitraryRestrictions
                    End If
                    If duplicatorHint IsNot Nothing Then
                        writeAccessor.RowBasedBusinessRulesEnabled = duplicatorHint.RowBasedBusinessRulesEnabled
                        writeAccessor.FieldBasedBusinessRulesEnabled = duplicatorHint.FieldBasedBusinessRulesEnabled
                    End If
                    Me.myWriteAccessors(sourceTable) = writeAccessor
                End If

                If readRow IsNot Nothing Then
                    Dim writeRow As Data.DataRow = writeAccessor.NewRow
                    Dim fields As FieldCollection = sourceTable.Fields
                    ' Copies values by ordinal, so both rows must share the table's field order.
                    ' System and server-determined fields, and fields whose hint clears
                    ' CopyFieldValue, keep the new row's defaults.
                    For i As Integer = 0 To fields.Count - 1
                        Dim currentField As Field = fields(i)
                        If Not (currentField.IsSystemField Or currentField.IsServerDetermined) Then
                            Dim fieldHint As RowDuplicatorFieldHint = currentField.Hints.FindFirst(Of RowDuplicatorFieldHint)()
                            If fieldHint Is Nothing OrElse fieldHint.CopyFieldValue Then
                                writeRow(i) = readRow(i)
                            End If
                        End If
                    Next
                    ' Only the root copy gets resolver values for its unique-index fields; detail
                    ' copies keep their copied unique values and instead get the reference field
                    ' set to the new parent's ID, so they attach to the copy rather than to the
                    ' original.
                    If detailReferenceField Is Nothing Then
                        For Each uniqueField As Field In sourceTable.GetFieldsOfUniqueIndexes()
                            If Not (uniqueField.IsSystemField Or uniqueField.IsServerDetermined) Then
                                writeRow(uniqueField.Name) = Me.myFieldValueResolver(uniqueField)
                            End If
                        Next
                    Else
                        writeRow(detailReferenceField.Name) = parentPrimaryKey
                    End If
                    ' The row is added, field rules run, and it is saved in the run's transaction
                    ' before "ID" is read back.
                    writeAccessor.AddRow(writeRow)
                    writeAccessor.CallFieldBasedBusinessRules(writeRow, Me.myUsedTransaction)
                    writeAccessor.SaveData(Me.myUsedTransaction, True)
                    Me.myRowsDuplicated += 1
                    If Me.myRowsDuplicatedByTable.ContainsKey(sourceTable) Then
                        Me.myRowsDuplicatedByTable(sourceTable) += 1
                    Else
                        Me.myRowsDuplicatedByTable(sourceTable) = 1
                    End If
                    Me.OnRowsDuplicatedChanged()
                    returnValue = CType(writeRow("ID"), Guid)

                    ' Detail references are visited in the order FindDetailReferences returns
                    ' them, unlike Parse, which sorts them.
                    If Not Me.myAborted Then
                        For Each detailReference As ReferenceField In sourceTable.FindDetailReferences(False)
                            If detailReference.DetailView IsNot Nothing AndAlso CurrentUserMayDuplicateRow(detailReference.Parent, myPermissionMode) Then
                                ' A fresh accessor over the DetailView, loaded with
                                ' sourcePrimaryKey, finds the original row's details. The count is
                                ' added to RowsToDuplicate before recursing. Example: a root with
                                ' 3 detail rows, each having 2 detail rows of their own, moves
                                ' RowsToDuplicate 1, 4, 6, 8, 10 and ends with RowsDuplicated at
                                ' 10.
                                Dim detailAccessor As New DataAccessor(DefaultObjects.DBFactory, detailReference.DetailView, detailReference)
                                detailAccessor.IgnoreArbitraryRestrictions = Me.IgnoreArbitraryRestrictions
                                Dim currentRowsCount As Integer = detailAccessor.LoadData(Me.myUsedTransaction, False, sourcePrimaryKey)
                                Me.myRowsToDuplicate += currentRowsCount
                                Me.OnRowsToDuplicateChanged()
                                If (currentRowsCount > 0) And Not Me.myAborted Then
                                    For Each detailRow As Data.DataRow In detailAccessor.Data.Tables(0).Rows
                                        ' Abort is checked before each detail row, so the
                                        ' remaining siblings and their subtrees are skipped.
                                        If Me.myAborted Then
                                            Exit For
                                        Else
                                            ' The child's returned ID is not needed; returnValue
                                            ' is passed down as the new parent key.
                                            Me.DuplicateRowInternal(detailReference.Parent, CType(detailRow("ID"), Guid), detailReference, returnValue)
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' Leave fires for every frame whose enter fired, including vetoed ones and those
            ' interrupted by Abort.
            Dim leaveArgs As LeaveTableEventArgs
            If detailReferenceField Is Nothing Then
                leaveArgs = New EnterTableEventArgs(sourceTable)
            Else
                leaveArgs = New EnterTableEventArgs(detailReferenceField)
            End If
            Me.OnLeaveTableDuplicating(leaveArgs)
        End If
        Return returnValue
    End Function

    Private Sub CheckBusy()
        If Me.IsBusy Then
            Throw New InvalidOperationException("This method may not be called while the RowDuplicator is busy.")
        End If
    End Sub

    ''' <summary>
    ''' Check-then-set with no locking; every caller resets myIsBusy in a Finally block.
    ''' </summary>
    Private Sub EnterBusy()
        CheckBusy()
        myIsBusy = True
    End Sub

    Public ReadOnly Property Table As Table

    Public ReadOnly Property SourcePrimaryKey As Guid

    Public Property PermissionMode As RowDuplicatorPermissionMode
        Get
            Return myPermissionMode
        End Get
        Set(value As RowDuplicatorPermissionMode)
            ' Property setters call CheckBusy, so settings cannot change mid-run, not even from
            ' event handlers.
            CheckBusy()
            myPermissionMode = value
        End Set
    End Property

    Public Property FieldValueResolver As IFieldValueResolver
        Get
            Return Me.myFieldValueResolver
        End Get
        Set(ByVal value As IFieldValueResolver)
            Me.CheckBusy()
            If value Is Nothing Then
                Throw New ArgumentNullException("FieldValueResolver")
            Else
                Me.myFieldValueResolver = value
            End If
        End Set
    End Property

    Public Property Transaction As Data.IDbTransaction
        Get
            Return Me.myTransaction
        End Get
        Set(ByVal Value As Data.IDbTransaction)
            ' Assigning a non-Nothing transaction also turns UseTransaction on. Assigning Nothing
            ' leaves UseTransaction as it is, so the next run opens an owned connection.
            CheckBusy()
            Me.myTransaction = Value
            If Value IsNot Nothing Then
                Me.myUseTransaction = True
            End If
        End Set
    End Property

    Public Function CurrentUserMayDuplicateRow() As Boolean
        Return CurrentUserMayDuplicateRow(Me.Table, Me.myPermissionMode)
    End Function

    ''' <summary>
    ''' With IgnoreMaxUIPermissionsAndIgnoreHintPermissions the hint is not consulted, so even Deny
    ''' is bypassed. Otherwise a hint decides: Deny returns False, and the two Allow values force or
    ''' skip the MaxUIOperations mask. Without a hint, the mask applies only in
    ''' RespectMaxUIPermissionsAndHints mode. Example: the user holds both required operations, but
    ''' MaxUIOperations lacks InsertIntoFirstTable; with masking the result is False.
    ''' </summary>
    Public Shared Function CurrentUserMayDuplicateRow(ByVal table As Table, ByVal mode As RowDuplicatorPermissionMode) As Boolean
        If table Is Nothing Then Throw New ArgumentNullException("table")
        Dim respectMaxUIPermissionsAndHints As Boolean
        If mode = RowDuplicatorPermissionMode.IgnoreMaxUIPermissionsAndIgnoreHintPermissions Then
            respectMaxUIPermissionsAndHints = False
        Else
            Dim duplicatorHint As RowDuplicatorHint = RowDuplicatorHint.Find(table.Hints)
            If duplicatorHint Is Nothing Then
                respectMaxUIPermissionsAndHints = mode = RowDuplicatorPermissionMode.RespectMaxUIPermissionsAndHints
            Else
                Select Case duplicatorHint.Permissions
                    Case RowDuplicationAuthorization.Deny
                        Return False
                    Case RowDuplicationAuthorization.AllowRespectMaxUIOperations
                        respectMaxUIPermissionsAndHints = True
                    Case RowDuplicationAuthorization.AllowIgnoreMaxUIOperations
                        respectMaxUIPermissionsAndHints = False
                End Select
            End If
        End If
        Dim ops As Operations = table.EditView.Permissions.GetCurrentUserPermissions().Operations
        If respectMaxUIPermissionsAndHints Then
            ops = ops And table.MaxUIOperations
        End If
        ' Both bits must survive: reading the source and inserting the copy.
        Return (ops And (Operations.SelectFromAllTables Or Operations.InsertIntoFirstTable)) = (Operations.SelectFromAllTables Or Operations.InsertIntoFirstTable)
    End Function

    ''' <summary>
    ''' Clears the abort flag but leaves counters, accessors and TargetPrimaryKey untouched.
    ''' </summary>
    Public Sub Parse()
        Me.EnterBusy()
        Try
            Me.myAborted = False
            Me.ParseInternal(Me.Table, Nothing)
        Finally
            Me.myIsBusy = False
        End Try
    End Sub

    Public Sub DuplicateRow()
        Me.EnterBusy()
        Try
            ' Only the root table is checked here; detail tables are filtered silently inside the
            ' recursion.
            If Not Me.CurrentUserMayDuplicateRow() Then
                Throw New InvalidOperationException(String.Format("The current user does not have the permissions needed for duplicating a row in table {0}.", Me.Table.Name))
            End If
            Me.myAborted = False
            Me.myTargetPrimaryKey = Guid.Empty
            Me.myRowsToDuplicate = 0
            Me.myRowsDuplicated = 0
            Me.myRowsDuplicatedByTable.Clear()
            Me.myReadAccessors.Clear()
            Me.myWriteAccessors.Clear()
            ' Raised after the reset so handlers can Abort before any data is read; the checks
            ' that follow honour that.
            Me.OnRowsToDuplicateChanged()
            Me.OnRowsDuplicatedChanged()
            If Not Me.myAborted Then
                Me.myRowsToDuplicate = 1
                Me.OnRowsToDuplicateChanged()
                If Not Me.myAborted Then
                    ' There are three paths: no transaction; an owned connection and transaction;
                    ' or the caller's transaction.
                    If Not Me.UseTransaction Then
                        myUsedTransaction = Nothing
                        Me.myTargetPrimaryKey = Me.DuplicateRowInternal(Me.Table, Me.SourcePrimaryKey, Nothing, Guid.Empty)
                    Else
                        If Me.myTransaction Is Nothing Then
                            ' The owned connection is closed in all cases. Its transaction is
                            ' rolled back on an exception or after Abort (clearing
                            ' TargetPrimaryKey), and is committed otherwise.
                            Dim OwnedConnection As System.Data.IDbConnection = DefaultObjects.DBFactory.CreateConnection()
                            OwnedConnection.Open()
                            Try
                                Me.myUsedTransaction = OwnedConnection.BeginTransaction
                                Try
                                    Me.myTargetPrimaryKey = Me.DuplicateRowInternal(Me.Table, Me.SourcePrimaryKey, Nothing, Guid.Empty)
                                    If Me.myAborted Then
                                        Me.myUsedTransaction.Rollback()
                                        Me.myTargetPrimaryKey = Guid.Empty
                                    Else
                                        Me.myUsedTransaction.Commit()
                                    End If
                                Catch ex As Exception
                                    Me.myUsedTransaction.Rollback()
                                    Throw
                                End Try
                            Finally
                                OwnedConnection.Close()
                            End Try
                        Else
                            ' The caller's transaction is neither committed nor rolled back here.
                            ' After Abort, the partial inserts stay in it and TargetPrimaryKey
                            ' keeps whatever ID the root produced.
                            Me.myUsedTransaction = Me.myTransaction
                            Me.myTargetPrimaryKey = Me.DuplicateRowInternal(Me.Table, Me.SourcePrimaryKey, Nothing, Guid.Empty)
                        End If
                    End If
                End If
            End If
        Finally
            ' Runs on success and on exception alike; myUsedTransaction keeps its last value.
            Me.myIsBusy = False
            Me.myReadAccessors.Clear()
            Me.myWriteAccessors.Clear()
        End Try
    End Sub

    Public ReadOnly Property TargetPrimaryKey As Guid
        Get
            Return Me.myTargetPrimaryKey
        End Get
    End Property

    Public ReadOnly Property RowsToDuplicate As Integer
        Get
            Return Me.myRowsToDuplicate
        End Get
    End Property

    Public ReadOnly Property RowsDuplicated As Integer
        Get
            Return Me.myRowsDuplicated
        End Get
    End Property

    Public Function GetRowsDuplicatedByTable() As Tuple(Of Table, Integer)()
        ' Returns a new array, so later runs do not alter a snapshot already taken; entry order
        ' follows the dictionary.
        Return myRowsDuplicatedByTable.Select(Function(entry) New Tuple(Of Table, Integer)(entry.Key, entry.Value)).ToArray
    End Function

    Public ReadOnly Property Aborted As Boolean
        Get
            Return Me.myAborted
        End Get
    End Property

    ''' <summary>
    ''' Only sets the flag, which takes effect at the next check and can be called from event
    ''' handlers. Parse and DuplicateRow reset it on entry, so calling Abort before a run has no
    ''' effect.
    ''' </summary>
    Public Sub Abort()
        Me.myAborted = True
    End Sub

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return Me.myIsBusy
        End Get
    End Property

    Public Property IgnoreArbitraryRestrictions As Boolean
        Get
            Return Me.myIgnoreArbitraryRestrictions
        End Get
        Set(ByVal value As Boolean)
            Me.CheckBusy()
            Me.myIgnoreArbitraryRestrictions = value
        End Set
    End Property

    Public Property UseTransaction As Boolean
        Get
            Return Me.myUseTransaction
        End Get
        Set(ByVal value As Boolean)
            ' Turning transactions off also discards any caller-supplied Transaction.
            Me.CheckBusy()
            Me.myUseTransaction = value
            If Not value Then
                Me.myTransaction = Nothing
            End If
        End Set
    End Property

    Public Property ForceImportMode As Boolean
        Get
            Return Me.myForceImportMode
        End Get
        Set(value As Boolean)
            Me.CheckBusy()
            Me.myForceImportMode = value
        End Set
    End Property

    ''' <summary>
    ''' Table is the table being visited, which for a detail step is DetailReference.Parent;
    ''' DetailReference is Nothing only for the root table.
    ''' </summary>
    Public Class LeaveTableEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal table As Table)
            MyBase.New
            If table Is Nothing Then
                Throw New ArgumentNullException("table")
            End If
            Me.myTable = table
        End Sub

        Friend Sub New(ByVal detailReference As ReferenceField)
            MyBase.New
            If detailReference Is Nothing Then
                Throw New ArgumentNullException("detailReference")
            End If
            Me.myDetailReference = detailReference
            Me.myTable = detailReference.Parent
        End Sub

        Private myTable As Table
        Public ReadOnly Property Table As Table
            Get
                Return Me.myTable
            End Get
        End Property

        Private myDetailReference As ReferenceField
        Public ReadOnly Property DetailReference As ReferenceField
            Get
                Return Me.myDetailReference
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Allow starts True; a handler sets it to False to skip this table and everything below it.
    ''' </summary>
    Public Class EnterTableEventArgs
        Inherits LeaveTableEventArgs

        Friend Sub New(ByVal table As Table)
            MyBase.New(table)
        End Sub

        Friend Sub New(ByVal detailReference As ReferenceField)
            MyBase.New(detailReference)
        End Sub

        Private myAllow As Boolean = True
        Public Property Allow As Boolean
            Get
                Return Me.myAllow
            End Get
            Set(ByVal value As Boolean)
                Me.myAllow = value
            End Set
        End Property
    End Class
End Class
