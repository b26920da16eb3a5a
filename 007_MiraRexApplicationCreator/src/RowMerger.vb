' Merges a source row into a target row of the same table. It visits each table whose reference
' field points at this table, deletes or re-points the child rows of the source, and then deletes
' the source row. Where re-pointing a child would duplicate a unique index, that child is merged
' the same way, recursively, into the existing duplicate. The public MergeRows overloads reset
' per-run state, block re-entry and may own the transaction; the private MergeRows and MergeRow do
' the work. Every step raises an event whose Abort flag sets myIsAborted, which later steps check
' before going on, and per-table move and delete counts are kept for reading afterwards.
Imports MiraRex.Utilities

Public Class RowMerger
	Event MergeRowStarted As EventHandler(Of RowPairEventArgs)
	''' <summary>
	''' Each On* method follows the same pattern: log, raise the event, then honour Abort only after
	''' every handler has run; Abort just sets a flag, so the caller decides where to stop.
	''' </summary>
	Protected Sub OnMergeRowStarted(e As RowPairEventArgs)
		If myLogStream IsNot Nothing Then Log("Zusammenführung beginnt: " & e.ToString())
		RaiseEvent MergeRowStarted(Me, e)
		If e.Abort Then Abort()
	End Sub

	Event MergeRowFinished As EventHandler(Of RowPairEventArgs)
	Protected Sub OnMergeRowFinished(e As RowPairEventArgs)
		If myLogStream IsNot Nothing Then Log("Zusammenführung endet: " & e.ToString())
		RaiseEvent MergeRowFinished(Me, e)
		If e.Abort Then Abort()
	End Sub

	Event RowMoved As EventHandler(Of RowTablePairEventArgs)
	Protected Sub OnRowMoved(e As RowTablePairEventArgs)
		If myLogStream IsNot Nothing Then Log("Buche um: " & e.ToString())
		RaiseEvent RowMoved(Me, e)
		If e.Abort Then Abort()
	End Sub

	Event RowDeleted As EventHandler(Of SingleRowEventArgs)
	Protected Sub OnRowDeleted(e As SingleRowEventArgs)
		If myLogStream IsNot Nothing Then Log("Lösche Datensatz: " & e.ToString())
		RaiseEvent RowDeleted(Me, e)
		If e.Abort Then Abort()
	End Sub

	''' <summary>
	''' Base event data for one row; the row description is read in the constructor, before the row
	''' is moved or deleted, so ToString still works after the change.
	''' </summary>
	Public Class SingleRowEventArgs : Inherits EventArgs
		Public Sub New(transaction As IDbTransaction, table As Table, primaryKey As Guid)
			If table Is Nothing Then Throw New ArgumentNullException("table")
			' An empty Guid counts as a missing key.
			If primaryKey.Equals(Guid.Empty) Then Throw New ArgumentNullException("primaryKey")

			myTransaction = transaction
			myTable = table
			myPrimaryKey = primaryKey

			_OriginalRowDescription = myTable.RowDescription(myTransaction, myPrimaryKey)
		End Sub

		Protected ReadOnly Property Transaction() As IDbTransaction
			Get
				Return myTransaction
			End Get
		End Property
		Private myTransaction As IDbTransaction

		Public ReadOnly Property Table() As Table
			Get
				Return myTable
			End Get
		End Property
		Private myTable As Table

		Public ReadOnly Property PrimaryKey() As Guid
			Get
				Return myPrimaryKey
			End Get
		End Property
		Private myPrimaryKey As Guid

		Public Property Abort() As Boolean
			Get
				Return myAbort
			End Get
			Set
				myAbort = Value
			End Set
		End Property
		Private myAbort As Boolean

		Public ReadOnly Property OriginalRowDescription() As String
		Public Overrides Function ToString() As String
			Return myTable.FriendlyName & ": " & OriginalRowDescription
		End Function
	End Class

	''' <summary>
	''' Adds the key of the row that the source is merged into; both descriptions come from the same
	''' table.
	''' </summary>
	Public Class RowPairEventArgs : Inherits SingleRowEventArgs
		Public Sub New(transaction As IDbTransaction, table As Table, primaryKey As Guid, targetPrimaryKey As Guid)
			MyBase.New(transaction, table, primaryKey)
			If targetPrimaryKey.Equals(Guid.Empty) Then Throw New ArgumentNullException("targetPrimaryKey")

			myTargetPrimaryKey = targetPrimaryKey

			_OriginalTargetRowDescription = table.RowDescription(transaction, myTargetPrimaryKey, True)
		End Sub

		Public ReadOnly Property TargetPrimaryKey() As Guid
			Get
				Return myTargetPrimaryKey
			End Get
		End Property
		Private myTargetPrimaryKey As Guid

		Public ReadOnly Property OriginalTargetRowDescription() As String
		Public Overrides Function ToString() As String
			Return MyBase.ToString() & " => " & OriginalTargetRowDescription
		End Function
	End Class

	''' <summary>
	''' Used when a child row is re-pointed to a row of another table; ToString shows the target as
	''' described by TargetTable rather than the inherited OriginalTargetRowDescription, which the
	''' base constructor looks up in the source table.
	''' </summary>
	Public Class RowTablePairEventArgs : Inherits RowPairEventArgs
		Public Sub New(transaction As IDbTransaction, table As Table, primaryKey As Guid, targetTable As Table, targetPrimaryKey As Guid)
			MyBase.New(transaction, table, primaryKey, targetPrimaryKey)
			If targetTable Is Nothing Then Throw New ArgumentNullException("targetTable")

			myTargetTable = targetTable

			_OriginalTargetTableRowDescription = targetTable.RowDescription(transaction, targetPrimaryKey, True)
		End Sub

		Public ReadOnly Property TargetTable() As Table
			Get
				Return myTargetTable
			End Get
		End Property
		Private myTargetTable As Table

		Public ReadOnly Property OriginalTargetTableRowDescription() As String
		Public Overrides Function ToString() As String
			Return Table.FriendlyName & ": " & OriginalRowDescription & " => " & OriginalTargetTableRowDescription
		End Function
	End Class

	''' <summary>
	''' A value type, so changes must be written back to the dictionary, as IncrementStatistics
	''' below does.
	''' </summary>
	Private Structure TableData
		Public MovedRows, DeletedRows As Integer

		Public Sub IncrementStatistics(incrementMovedRows As Boolean, incrementDeletedRows As Boolean)
			If incrementMovedRows Then MovedRows += 1
			If incrementDeletedRows Then DeletedRows += 1
		End Sub
	End Structure

	Private myDBFactory As IDBFactory
	Private myTable As Table
	Private myTransaction As IDbTransaction
	Private myIsAborted, myIsMerging As Boolean
	''' <summary>
	''' Tables in the order they were first touched; the totals and GetTouchedTables iterate this
	''' list, and myTableStatistics holds the counts.
	''' </summary>
	Private myTouchedTables As New List(Of Table)
	Private myTableStatistics As New Dictionary(Of Table, TableData)
	Private myLogStream As IO.TextWriter

	Private Sub NewInternal(dbFactory As IDBFactory, table As Table)
		If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
		If table Is Nothing Then Throw New ArgumentNullException("table")

		myDBFactory = dbFactory
		myTable = table
	End Sub

	Public Sub New(dbFactory As IDBFactory, table As Table)
		NewInternal(dbFactory, table)
	End Sub

	Public Sub New(table As Table)
		NewInternal(DefaultObjects.DBFactory, table)
	End Sub

	''' <summary>
	''' Calling with both flags False only registers the table as touched, with zero counts.
	''' </summary>
	Private Sub IncrementStatistics(table As Table, incrementMovedRows As Boolean, incrementDeletedRows As Boolean)
		If Not myTableStatistics.ContainsKey(table) Then
			myTouchedTables.Add(table)
			myTableStatistics.Add(table, Nothing)
		End If

		' Copy out, change, store back; changing the struct through the dictionary indexer would
		' only change a temporary copy.
		Dim value As TableData = myTableStatistics(table)
		value.IncrementStatistics(incrementMovedRows, incrementDeletedRows)
		myTableStatistics(table) = value
	End Sub

	''' <summary>
	''' Re-points one child row to targetPrimaryKey unless a unique non-primary-key index would then
	''' hold two equal rows. Example: for a unique index on (MasterRef, Code) the arrays get three
	''' slots: fields [MasterRef, MasterRef, Code] and values [target, target, row's Code]. If a row
	''' matches, the child is merged into it instead of moved.
	''' </summary>
	Private Sub MergeRow(sourceRow As DataRow, reference As FieldTypes.ReferenceField, targetPrimaryKey As Guid, detailAccessor As DataAccessor)
		Dim referenceFields() As Field, referenceFieldValues() As Object
		Dim referenceFieldsIndex As Integer
		Dim duplicatePrimaryKeys() As Guid, duplicatePrimaryKey As Guid
		Dim uniqueConflicts As Boolean = False

		For Each referenceIdx As Index In reference.Parent.Indexes
			If referenceIdx.Unique And referenceIdx IsNot reference.Parent.PrimaryKeyIndex Then
				' ReDim with the upper bound Count gives Count + 1 slots; slot 0 always filters on
				' the reference field with the target key.
				ReDim referenceFields(referenceIdx.Fields.Count)
				ReDim referenceFieldValues(referenceIdx.Fields.Count)
				referenceFields(0) = reference
				referenceFieldValues(0) = targetPrimaryKey
				referenceFieldsIndex = 0
				Dim csok As Boolean = True

				For Each referenceIdxFld As IndexField In referenceIdx.Fields
					' An index containing the primary key field is skipped entirely, leaving the
					' arrays partly filled but unused.
					If referenceIdxFld.Field Is reference.Parent.PrimaryKeyField Then
						csok = False
						Exit For
					Else
						referenceFieldsIndex += 1
						referenceFields(referenceFieldsIndex) = referenceIdxFld.Field

						If referenceIdxFld.Field Is reference Then
							referenceFieldValues(referenceFieldsIndex) = targetPrimaryKey
						Else
							referenceFieldValues(referenceFieldsIndex) = sourceRow.Item(referenceIdxFld.Field.Name)
						End If
					End If
				Next
				If csok Then
					duplicatePrimaryKeys = reference.Parent.FindPrimaryKeys(myTransaction, IgnoreArbitraryRestrictions, referenceFields, referenceFieldValues, 0, False)
					If duplicatePrimaryKeys.Length > 0 Then
						If myLogStream IsNot Nothing Then
							Dim idxtext As New Text.StringBuilder
							For Each indexField As IndexField In referenceIdx.Fields
								If idxtext.Length > 0 Then idxtext.Append(", ")
								idxtext.Append(indexField.Field.FriendlyName)
							Next
							Log("Datensatz mit identischen Inhalten in " & idxtext.ToString() & " existiert bereits; Zusammenführung erforderlich.")
						End If
						uniqueConflicts = True
						' Only the first conflicting index and its first matching key are used.
						duplicatePrimaryKey = duplicatePrimaryKeys(0)
						Exit For
					End If
				End If
			End If
		Next

		If uniqueConflicts Then
			' Recursion: the child's own children are handled, and the child is deleted, inside
			' the nested MergeRows.
			MergeRows(reference.Parent, CType(sourceRow("ID"), Guid), duplicatePrimaryKey)
		Else
			Dim sourcePrimaryKey As Guid = CType(sourceRow("ID"), Guid)

			OnRowMoved(New RowTablePairEventArgs(myTransaction, reference.Parent, sourcePrimaryKey, reference.MasterTable, targetPrimaryKey))
			' With DisableOptimizations, cached rows are dropped so FindRow reads the row again
			' inside the transaction.
			If DisableOptimizations Then detailAccessor.ClearData()
			Dim targetRow As DataRow = detailAccessor.FindRow(myTransaction, sourcePrimaryKey)
			targetRow(reference.Name) = targetPrimaryKey
			detailAccessor.SaveData(myTransaction, True)
			' Counted against the child's table, not the master.
			IncrementStatistics(reference.Parent, True, False)
		End If
	End Sub

	''' <summary>
	''' Does the work for one pair: start event, then each child reference in ascending
	''' RowMergeOrder, then deletion of the source row and the finish event. A child reference is
	''' skipped when marked SkipChildrenOnRowMerge or when the current user lacks the combined
	''' update/delete permission on its edit view.
	''' </summary>
	Private Sub MergeRows(table As Table, sourcePrimaryKey As Guid, targetPrimaryKey As Guid)
		If Not myIsAborted Then
			' Registers the table even if no row ends up moved or deleted.
			IncrementStatistics(table, False, False)
			OnMergeRowStarted(New RowPairEventArgs(myTransaction, table, sourcePrimaryKey, targetPrimaryKey))
		End If

		Dim accessor As DataAccessor, detailAccessor As DataAccessor
		Dim row As DataRow
		If Not myIsAborted Then
			accessor = New DataAccessor(myDBFactory, table.EditView)
			accessor.IgnoreArbitraryRestrictions = IgnoreArbitraryRestrictions
			accessor.DefaultTransaction = myTransaction

			For Each detailRef As FieldTypes.ReferenceField In table.FindDetailReferences(True).OrderBy(Function(ref) ref.Parent.RowMergeOrder)
				If Not detailRef.SkipChildrenOnRowMerge AndAlso detailRef.Parent.EditView.Permissions.GetCurrentUserPermissions()(Operations.UpdateFirstTable Or Operations.DeleteFromFirstTable) Then
					' Slow path: look up child keys and load each row singly; the other branch
					' loads all children at once through the detail view filtered by the source
					' key.
					If detailRef.DetailView Is Nothing OrElse DisableOptimizations Then
						detailAccessor = New DataAccessor(myDBFactory, detailRef.Parent.EditView)
						detailAccessor.IgnoreArbitraryRestrictions = IgnoreArbitraryRestrictions
						detailAccessor.DefaultTransaction = myTransaction
						Dim detailPrimaryKeys As Guid() = detailRef.Parent.FindPrimaryKeys(myTransaction, IgnoreArbitraryRestrictions, detailRef, sourcePrimaryKey, 0, False)
						For Each detailPrimaryKey As Guid In detailPrimaryKeys
							' Exit Sub on abort also skips deleting the source row and the finish
							' event.
							If myIsAborted Then Exit Sub
							If detailRef.Parent.AlwaysDeleteOnMerge Then
								row = detailAccessor.FindRow(myTransaction, detailPrimaryKey)
								If row IsNot Nothing Then
									IncrementStatistics(detailRef.Parent, False, True)
									OnRowDeleted(New SingleRowEventArgs(myTransaction, detailRef.Parent, detailPrimaryKey))
									row.Delete()
									detailAccessor.SaveData(myTransaction, True)
									' For tables expecting many rows, the loaded rows are dropped
									' after each one so the accessor does not accumulate them.
									If detailRef.Parent.ManyRowsExpected Then detailAccessor.ClearData()
								End If
							Else
								MergeRow(detailAccessor.FindRow(myTransaction, detailPrimaryKey), detailRef, targetPrimaryKey, detailAccessor)
								If detailRef.Parent.ManyRowsExpected Then detailAccessor.ClearData()
							End If
						Next
					Else
						detailAccessor = New DataAccessor(myDBFactory, detailRef.Parent.EditView, detailRef)
						detailAccessor.IgnoreArbitraryRestrictions = IgnoreArbitraryRestrictions
						detailAccessor.DefaultTransaction = myTransaction
						Dim detailCount As Integer = detailAccessor.LoadData(myTransaction, False, sourcePrimaryKey)
						If detailCount > 0 Then
							' Deletions are collected and done after the enumeration of the loaded
							' rows, then written with one SaveData call.
							Dim rows As New List(Of DataRow)
							For Each row In detailAccessor.Data.Tables(0).Rows
								If myIsAborted Then Exit Sub
								If detailRef.Parent.AlwaysDeleteOnMerge Then
									rows.Add(row)
								Else
									MergeRow(row, detailRef, targetPrimaryKey, detailAccessor)
								End If
							Next
							If rows.Count > 0 Then
								For Each row In rows
									IncrementStatistics(detailRef.Parent, False, True)
									OnRowDeleted(New SingleRowEventArgs(myTransaction, detailRef.Parent, CType(row("ID"), Guid)))
									row.Delete()
								Next
								detailAccessor.SaveData(myTransaction, True)
							End If
						End If
					End If
				End If
			Next
		End If

		' accessor is always assigned here: myIsAborted only turns from False to True during a
		' run, so if this block runs, the earlier one did too.
		If Not myIsAborted Then
			' Built before the delete so its descriptions are read while the source row still
			' exists.
			Dim mergeFinishedArgs As New RowPairEventArgs(myTransaction, table, sourcePrimaryKey, targetPrimaryKey)
			row = accessor.FindRow(myTransaction, sourcePrimaryKey)
			If row IsNot Nothing Then
				OnRowDeleted(New SingleRowEventArgs(myTransaction, table, sourcePrimaryKey))
				row.Delete()
				accessor.SaveData(myTransaction, True)
				IncrementStatistics(table, False, True)
				' An abort from the RowDeleted handler still leaves the delete saved and counted,
				' but skips the finish event.
				If myIsAborted Then Exit Sub
			End If
			OnMergeRowFinished(mergeFinishedArgs)
		End If
	End Sub

	Public ReadOnly Property Table() As Table
		Get
			Return myTable
		End Get
	End Property

	''' <summary>
	''' Empty text throws even when no log stream is set; each line is the current time, a tab and
	''' the text.
	''' </summary>
	Private Sub Log(text As String)
		If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
		If myLogStream IsNot Nothing Then
			With myLogStream
				.Write(Now)
				.Write(vbTab)
				.WriteLine(text)
			End With
		End If
	End Sub

	''' <summary>
	''' Runs a merge inside a transaction owned by the caller, who must commit or roll back and
	''' should check IsAborted. Statistics from the previous run are cleared at the start and stay
	''' readable after the call.
	''' </summary>
	Public Sub MergeRows(transaction As IDbTransaction, sourcePrimaryKey As Guid, targetPrimaryKey As Guid)
		If transaction Is Nothing Then Throw New ArgumentNullException("transaction")
		If sourcePrimaryKey.Equals(Guid.Empty) Then Throw New ArgumentNullException("sourcePrimaryKey")
		If targetPrimaryKey.Equals(Guid.Empty) Then Throw New ArgumentNullException("targetPrimaryKey")
		If sourcePrimaryKey.Equals(targetPrimaryKey) Then Throw New ArgumentException("sourcePrimaryKey and targetPrimaryKey must be different")
		' Rejects calls from event handlers during a merge, since the per-run state is shared.
		If myIsMerging Then Throw New InvalidOperationException("MergeRows cannot be recursively called while this object is merging rows.")
		myIsMerging = True
		Try
			myIsAborted = False

			myTransaction = transaction
			myTouchedTables.Clear()
			myTableStatistics.Clear()

			Log("Zusammenführung von Datensätzen beginnt")
			MergeRows(myTable, sourcePrimaryKey, targetPrimaryKey)
			Log("Zusammenführung von Datensätzen beeendet.")

		Finally
			' Reset even on exceptions so the object can merge again; myIsAborted is left for the
			' caller to read.
			myIsMerging = False
		End Try
	End Sub

	''' <summary>
	''' Opens its own connection and transaction. It rolls back when simulateOnly is set, when a
	''' handler aborted, or on any exception, which is then rethrown; otherwise it commits.
	''' </summary>
	Public Sub MergeRows(sourcePrimaryKey As Guid, targetPrimaryKey As Guid, simulateOnly As Boolean)
		Using connection As IDbConnection = myDBFactory.CreateConnection()
			connection.Open()
			Dim transaction As IDbTransaction = connection.BeginTransaction()
			Try
				MergeRows(transaction, sourcePrimaryKey, targetPrimaryKey)
				If simulateOnly Or myIsAborted Then
					Log("Simulation oder Abbruch. Änderungen werden zurückgenommen.")
					transaction.Rollback()
				Else
					Log("Änderungen werden übernommen.")
					transaction.Commit()
				End If
			Catch ex As Exception
				transaction.Rollback()
				Log("Änderungen werden wegen Fehler zurückgenommen: " & ex.Message)
				Throw
			End Try
		End Using
	End Sub

	''' <summary>
	''' Returns a copy in first-touch order; with no touched tables, Count - 1 is -1 and the array
	''' is empty.
	''' </summary>
	Public Function GetTouchedTables() As Table()
		Dim array(myTouchedTables.Count - 1) As Table
		myTouchedTables.CopyTo(array)
		Return array
	End Function

	''' <summary>
	''' Default indexed property, so merger(table) gives that table's moved-row count, or 0 for a
	''' table not touched in the last run.
	''' </summary>
	Default Public ReadOnly Property MovedRows(table As Table) As Integer
		Get
			If myTableStatistics.ContainsKey(table) Then
				Return myTableStatistics(table).MovedRows
			Else
				Return 0
			End If
		End Get
	End Property

	''' <summary>
	''' Summed on each read from the statistics of the last run.
	''' </summary>
	Public ReadOnly Property TotalMovedRows() As Integer
		Get
			Dim value As Integer

			For Each table As Table In myTouchedTables
				value += myTableStatistics(table).MovedRows
			Next
			Return value
		End Get
	End Property

	Public ReadOnly Property DeletedRows(table As Table) As Integer
		Get
			If myTableStatistics.ContainsKey(table) Then
				Return myTableStatistics(table).DeletedRows
			Else
				Return 0
			End If
		End Get
	End Property

	Public ReadOnly Property TotalDeletedRows() As Integer
		Get
			Dim value As Integer

			For Each table As Table In myTouchedTables
				value += myTableStatistics(table).DeletedRows
			Next
			Return value
		End Get
	End Property

	''' <summary>
	''' Ignored outside a merge; during one, it only sets a flag that the merge checks between
	''' steps, so the current database call still completes.
	''' </summary>
	Public Sub Abort()
		If myIsMerging Then myIsAborted = True
	End Sub

	Public ReadOnly Property IsAborted() As Boolean
		Get
			Return myIsAborted
		End Get
	End Property

	Public ReadOnly Property IsMerging() As Boolean
		Get
			Return myIsMerging
		End Get
	End Property

	Public Property LogStream() As IO.TextWriter
		Get
			Return myLogStream
		End Get
		Set
			myLogStream = Value
		End Set
	End Property

	''' <summary>
	''' Passed to every accessor and key lookup made during a merge.
	''' </summary>
	Public Property IgnoreArbitraryRestrictions() As Boolean
	''' <summary>
	''' Forces the one-row-at-a-time path for child rows and makes MergeRow reload the row before
	''' moving it.
	''' </summary>
	Public Property DisableOptimizations() As Boolean

End Class
