' Wraps a table-level DataAccessor in a typed accessor that keeps a collection of row wrappers
' (TRow) in step with the DataRows of the accessor's first DataTable. The abstract base builds the
' DataAccessor lazily on first use, choosing how to build it from the context's import style. It
' forwards flags, key lookups, saving and business-rule calls to that accessor, passing along the
' context's transaction. The generic subclass loads, finds, adds and saves rows through the
' accessor and then calls SynchronizeRows, which drops wrappers of detached rows and wraps
' DataRows that have no wrapper yet. Context should be set before anything touches Accessor,
' because the accessor is cached on first use and is not rebuilt when Context is assigned later.
Imports MiraRex.Utilities.Collections

''' <summary>
''' Holds the typed row wrappers of one accessor, identified by a Guid unique property value;
''' Validate admits a wrapper only if it already points at a DataRow.
''' </summary>
Public NotInheritable Class DataGateRowBaseCollection(Of TRow As {New, DataGateRowBase})
  Inherits ParentedItemsCollection(Of DataGateAccessorBase, Guid, TRow)

  ''' <summary>
  ''' Used by DataGateAccessor; the parent link is what lets ItemExistsAlready consult the parent
  ''' context's import style.
  ''' </summary>
  Friend Sub New(ByVal parent As DataGateAccessorBase)
    MyBase.New(False, parent)
  End Sub

  ''' <summary>
  ''' Builds a parentless collection by wrapping each DataRow in a new TRow; with no parent,
  ''' ItemExistsAlready always falls back to the base duplicate check.
  ''' </summary>
  Public Sub New(ByVal rows As DataRowCollection)
    MyBase.New(False)

    If rows Is Nothing Then Throw New ArgumentNullException("rows")

    For Each row As DataRow In rows
      Dim typedRow As New TRow
      typedRow.BaseRow = row
      Me.Add(typedRow)
    Next
  End Sub

  ''' <summary>
  ''' Rejects wrappers whose BaseRow is unset, so every stored wrapper refers to a DataRow; a
  ''' Nothing item skips this check and is judged by the base rule alone.
  ''' </summary>
  Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As TRow) As Boolean
    If item IsNot Nothing AndAlso item.BaseRow Is Nothing Then
      Throw New InvalidOperationException("Don't add rows to the DataGateRowBaseCollection directly. Use DataGateAccessorBase.AddRow instead.")
    End If

    Return MyBase.Validate(targetIndex, item)
  End Function

  Protected Overrides Function ItemExistsAlready(ByVal item As TRow) As Boolean
    ' Under any import style other than NormalInsertUpdate, a row whose unique value is Guid.Empty
    ' is never treated as a duplicate, so several rows without a primary key can coexist; e.g. two
    ' imported wrappers both reporting Guid.Empty are both accepted.
    If (Me.Parent IsNot Nothing AndAlso Me.Parent.Context.ImportStyle <> Global.MiraRex.ApplicationCreator.DataAccessorImportStyle.NormalInsertUpdate AndAlso item.UniquePropertyValue = Guid.Empty) Then
      Return False
    Else
      Return MyBase.ItemExistsAlready(item)
    End If
  End Function
  ''' <summary>
  ''' Works with ItemExistsAlready: key-less rows stay out of the Guid index, so they cannot collide
  ''' there or be found by Guid.Empty.
  ''' </summary>
  Protected Overrides Function ShallUniquePropertyBeIndexed(ByVal uniquePropertyValue As Guid) As Boolean
    'Do not index Guid.Empty!
    Return (uniquePropertyValue <> Guid.Empty)
  End Function

End Class

''' <summary>
''' Holds the table, the lazily built DataAccessor and the once-only context, and routes every data
''' operation of a typed accessor through them.
''' </summary>
Public MustInherit Class DataGateAccessorBase
  ''' <summary>
  ''' Assigned only in the constructor and never Nothing afterwards.
  ''' </summary>
  Private myTable As Table
  ''' <summary>
  ''' Created on first read of Accessor and then reused for the object's lifetime.
  ''' </summary>
  Private myAccessor As DataAccessor
  ''' <summary>
  ''' Assigned at most once through the Context setter.
  ''' </summary>
  Private myContext As DataGateContextBase

  Public MustOverride Sub Clear()

  ''' <summary>
  ''' Implementations return how many of the given keys were found.
  ''' </summary>
  Public MustOverride Function Load(ByVal ParamArray primaryKeys() As Guid) As Integer
  Public MustOverride ReadOnly Property RowCount() As Integer

  Public MustOverride Sub Save()
  Public MustOverride Sub Save(ByVal rowState As DataRowState, ByVal autoMergeOrForget As Boolean)
  Public MustOverride Function MergeAndAcceptChangesForCommit() As Boolean

  ''' <summary>
  ''' Re-aligns the wrapper collection with the DataRows held by the accessor; the Save methods call
  ''' it after writing.
  ''' </summary>
  Friend MustOverride Sub SynchronizeRows()

  Public MustOverride Sub ForgetChangesForRollback()

  ''' <summary>
  ''' Only the table is required here; the context arrives later through the Friend Context setter.
  ''' </summary>
  Protected Sub New(ByVal table As Table)
    MyBase.New()
    If table Is Nothing Then Throw New ArgumentNullException("table")
    myTable = table
  End Sub

  Public Property Context() As DataGateContextBase
    Get
      Return Me.myContext
    End Get
    Friend Set(ByVal value As DataGateContextBase)
      If value Is Nothing Then Throw New ArgumentNullException("context")
      ' A second assignment throws, so the accessor's transaction and import style cannot silently
      ' change after it was built.
      If Me.myContext IsNot Nothing Then Throw New InvalidOperationException("Context can only be set once.")
      Me.myContext = value
    End Set
  End Property

  Public ReadOnly Property Table() As Table
    Get
      Return Me.myTable
    End Get
  End Property

  ''' <summary>
  ''' Builds the DataAccessor on first access and caches it, so the context's state at that moment
  ''' fixes its kind and default transaction.
  ''' </summary>
  Protected ReadOnly Property Accessor() As DataAccessor
    Get
      If Me.myAccessor Is Nothing Then
        ' Without a context, the accessor gets neither an import style nor a default transaction,
        ' and this stays so even after Context is set.
        If Me.myContext Is Nothing Then
          Me.myAccessor = New DataAccessor(Me.myTable)
        Else
          If Me.myContext.ImportStyle = DataAccessorImportStyle.ImportByImportIndex Then
            ' Import-by-index works on the table's by-import-key view rather than on the table
            ' itself, so rows can be matched by import key.
            Me.myAccessor = New DataAccessor(DefaultObjects.DBFactory, Me.myTable.GetByImportKeyView, Me.myContext.ImportStyle)
            Me.myAccessor.DefaultTransaction = Me.myContext.Transaction
            If Me.myContext.ImportStyle = DataAccessorImportStyle.ImportByImportIndex Then
              'Die Import-Indexierung gibt die [{Tabelle}Key]-Spalte verbindlich vor, sonst liess sich der Aufruf an LoadByKey nicht verbinden
              'Wenn aber die Importstrategie besagt, dass Daten ohne Importschlüssel angenommen werden können, so muss
              'diese Spalte auch DBNull.Value akzeptieren:
              For Each idxField As IndexField In Me.Table.ImportIndex.Fields
                ' Relaxes only the in-memory DataColumn, letting rows without import key values be
                ' added to the local table.
                myAccessor.FirstTable.Columns(idxField.Field.Name).AllowDBNull = True
              Next
            End If
          Else
            ' For every other style the accessor is built on the table itself, carrying the style
            ' and sharing the context's transaction.
            Me.myAccessor = New DataAccessor(Me.myTable, Me.myContext.ImportStyle)
            Me.myAccessor.DefaultTransaction = Me.myContext.Transaction
          End If
        End If
      End If
      Return Me.myAccessor
    End Get
  End Property
  ''' <summary>
  ''' Forwards to the accessor, so even reading this value creates the accessor.
  ''' </summary>
  Public Property CommandTimeoutSeconds As Integer
    Get
      Return Me.Accessor.CommandTimeoutSeconds
    End Get
    Set(value As Integer)
      Me.Accessor.CommandTimeoutSeconds = value
    End Set
  End Property
  Public Function GetLoadedPrimaryKeys() As Guid()
    ' No loaded table yields an empty array rather than Nothing.
    If Me.Accessor.FirstTable Is Nothing Then
      Return New Guid() {}
    Else
      ' Reads the ID column of each DataRow in the table, in table order, and expects it to hold a
      ' Guid.
      Return (From row As DataRow In Me.Accessor.FirstTable.Rows Select CType(row("ID"), Guid)).ToArray
    End If
  End Function
  ''' <summary>
  ''' Nothing when the accessor has no first row; otherwise that row's ID as a Guid.
  ''' </summary>
  Public ReadOnly Property FirstPrimaryKey() As Guid?
    Get
      If Me.Accessor.FirstRow Is Nothing Then
        Return Nothing
      Else
        Return CType(Me.Accessor.FirstRow("ID"), Guid)
      End If
    End Get
  End Property
  ''' <summary>
  ''' Reflects pending changes in the accessor's DataSet, not in the wrapper collection.
  ''' </summary>
  Public ReadOnly Property HasChanges As Boolean
    Get
      Return Me.Accessor.Data.HasChanges
    End Get
  End Property

  ''' <summary>
  ''' Runs the accessor's field rules inside the context's transaction, so a context is required.
  ''' </summary>
  Friend Sub CallFieldBasedBusinessRules(ByVal row As DataRow)
    Me.Accessor.CallFieldBasedBusinessRules(row, Me.Context.Transaction)
  End Sub
  ''' <summary>
  ''' Checks one row through the accessor inside the context's transaction; includeWarnings is
  ''' passed through unchanged.
  ''' </summary>
  Friend Function CheckRowDataIsValid(ByVal row As DataRow, ByVal includeWarnings As Boolean) As DataCheckResult
    Return Me.Accessor.CheckRowDataIsValid(row, includeWarnings, Me.Context.Transaction)
  End Function
  ''' <summary>
  ''' Also governs FindPrimaryKeys, FindRows and RefreshRows, which pass this flag along.
  ''' </summary>
  Public Property IgnoreArbitraryRestrictions() As Boolean
    Get
      Return Me.Accessor.IgnoreArbitraryRestrictions
    End Get
    Set(ByVal value As Boolean)
      Me.Accessor.IgnoreArbitraryRestrictions = value
    End Set
  End Property

  Public Property RowBasedBusinessRulesEnabled() As Boolean
    Get
      Return Me.Accessor.RowBasedBusinessRulesEnabled
    End Get
    Set(ByVal value As Boolean)
      Me.Accessor.RowBasedBusinessRulesEnabled = value
    End Set
  End Property

  Public Property FieldBasedBusinessRulesEnabled() As Boolean
    Get
      Return Me.Accessor.FieldBasedBusinessRulesEnabled
    End Get
    Set(ByVal value As Boolean)
      Me.Accessor.FieldBasedBusinessRulesEnabled = value
    End Set
  End Property

  Public Property RowValidatorsEnabled() As Boolean
    Get
      Return Me.Accessor.RowValidatorsEnabled
    End Get
    Set(ByVal value As Boolean)
      Me.Accessor.RowValidatorsEnabled = value
    End Set
  End Property

  ''' <summary>
  ''' Each FindPrimaryKeys overload queries the table for keys only, loading no rows, and passes the
  ''' context's transaction and IgnoreArbitraryRestrictions.
  ''' </summary>
  Public Function FindPrimaryKeys(ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal fields() As Field, ByVal comparisons() As ComparisonType, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fields, comparisons, fieldValues, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal fields() As Field, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fields, fieldValues, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal field As Field, ByVal comparison As ComparisonType, ByVal value As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, field, comparison, value, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal field As Field, ByVal value As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, field, value, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldNames, comparisons, fieldValues, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal fieldNames() As String, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldNames, fieldValues, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal fieldName As String, ByVal comparison As ComparisonType, ByVal fieldValue As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldName, comparison, fieldValue, maxRows, sortedResults)
  End Function
  Public Function FindPrimaryKeys(ByVal fieldName As String, ByVal fieldValue As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As Guid()
    Return Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldName, fieldValue, maxRows, sortedResults)
  End Function


  ''' <summary>
  ''' Completes saving inside the context's transaction.
  ''' </summary>
  Public Sub FinishSaving()
    Me.Accessor.FinishSaving(Me.myContext.Transaction)
  End Sub
  ''' <summary>
  ''' Called once the transaction has ended; exception carries its failure and is passed to the
  ''' accessor.
  ''' </summary>
  Public Sub FinishSavingAfterTransaction(ByVal exception As Exception)
    Me.Accessor.FinishSavingAfterTransaction(exception)
  End Sub

  Public Property RuntimeCalculatorsEnabled() As Boolean
    Get
      Return Me.Accessor.RuntimeCalculatorsEnabled
    End Get
    Set(ByVal value As Boolean)
      Me.Accessor.RuntimeCalculatorsEnabled = value
    End Set
  End Property

  ''' <summary>
  ''' The collection is owned by the accessor; this property only exposes it.
  ''' </summary>
  Public ReadOnly Property RuntimeCalculatedValues As FieldValuePairCollection
    Get
      Return Me.Accessor.RuntimeCalculatedValues
    End Get
  End Property
  Public Sub ResetAllRuntimeCalculatedOutputFieldValues()
    Me.Accessor.ResetAllRuntimeCalculatedOutputFieldValues()
  End Sub
  ''' <summary>
  ''' Hands the accessor the wrapper's underlying DataRow, together with the context's transaction.
  ''' </summary>
  Friend Sub InvokeRuntimeCalculators(ByVal invocations As RuntimeCalculatorInvocations, ByVal invokingRow As DataGateRowBase)
    Me.Accessor.InvokeRuntimeCalculators(Me.Context.Transaction, invocations, invokingRow.BaseRow)
  End Sub
  ''' <summary>
  ''' Reads the field rather than Accessor, so it never creates an accessor; before first use it
  ''' reports 0, and with 1234 rows the count is formatted with N0 using the current culture.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return String.Format("{0:N0} rows in ", If(Me.myAccessor Is Nothing OrElse Me.myAccessor.FirstTable Is Nothing, 0, Me.myAccessor.FirstTable.Rows.Count)) & MyBase.ToString
  End Function
End Class

Partial Public MustInherit Class DataGateAccessor(Of TRow As {New, DataGateRowBase})
  Inherits DataGateAccessorBase

  ''' <summary>
  ''' Created in the constructor with this accessor as its parent, and never replaced.
  ''' </summary>
  Private myRows As DataGateRowBaseCollection(Of TRow)

  Protected Sub New(ByVal table As Table)
    MyBase.New(table)
    Me.myRows = New DataGateRowBaseCollection(Of TRow)(Me)
  End Sub

  ''' <summary>
  ''' Wrappers are removed first, walking backwards so RemoveAt does not shift indexes still to be
  ''' visited; then missing DataRows are wrapped.
  ''' </summary>
  Friend Overrides Sub SynchronizeRows()
    'Entfernte Zeilen rausschmeissen:
    For rowIndex As Integer = Me.Rows.Count - 1 To 0 Step -1
      Dim row As TRow = Me.Rows(rowIndex)
      If row.RowState = DataRowState.Detached Then Me.Rows.RemoveAt(rowIndex)
    Next

    'Neue Zeilen übernehmen
    If Me.Context.ImportStyle = Global.MiraRex.ApplicationCreator.DataAccessorImportStyle.ImportByImportIndex Then
      ' Deleted and detached DataRows are skipped, so wrappers are created only for live rows.
      For Each da As DataRow In Me.Accessor.FirstTable.Rows
        If da.RowState = DataRowState.Deleted OrElse da.RowState = DataRowState.Detached Then Continue For
        Dim daPK As Object = da("ID")
        ' A DataRow with a DBNull ID is matched by content: it counts as present if some wrapper
        ' has equal values in every import index field, e.g. fields (A, B) with values (1, 2) on
        ' both sides; otherwise a new wrapper is added.
        If Convert.IsDBNull(daPK) Then
          'Spezialfall: Primärschlüssel im Import nicht gegeben.
          'Versuche, Bezug nach Inhalt herzustellen:
          If (From typedRow As TRow In Me.Rows Where (From idxField As IndexField In Me.Table.ImportIndex.Fields Where Not Field.AreValuesEqual(da(idxField.Field.Name), typedRow.UntypedFieldValue(idxField.Field))).FirstOrDefault Is Nothing).FirstOrDefault Is Nothing Then
            'DAS dazugehörige Objekt gibt es nicht, also halt mal erstellen:
            Me.Rows.Add(New TRow With {.BaseRow = da})
          End If
        Else
          ' With an ID present, a wrapper is added only if the collection does not already hold
          ' that Guid.
          If Not Me.Rows.Contains(CType(daPK, Guid)) Then
            Me.Rows.Add(New TRow With {.BaseRow = da})
          End If
        End If
      Next
    Else
      ' In the other styles, every live DataRow is expected to hold a Guid ID, since the value is
      ' cast directly.
      For Each da As DataRow In Me.Accessor.FirstTable.Rows
        If da.RowState <> DataRowState.Deleted AndAlso da.RowState <> DataRowState.Detached AndAlso Not Me.Rows.Contains(CType(da("ID"), Guid)) Then
          Me.Rows.Add(New TRow With {.BaseRow = da})
        End If
      Next
    End If

    'Datenzustand neu aufnehmen:
    For Each row In Me.Rows
      ' Clears each wrapper's supplemental cache so that values derived from the now-changed data
      ' are computed afresh.
      row.ClearSupplementalFieldValueCache()
    Next
  End Sub
  ''' <summary>
  ''' Clears both the accessor's data and the wrappers, so neither keeps rows the other has lost.
  ''' </summary>
  Public Overrides Sub Clear()
    Me.Accessor.ClearData()
    Me.myRows.Clear()
  End Sub

  Public ReadOnly Property Rows() As DataGateRowBaseCollection(Of TRow)
    Get
      Return Me.myRows
    End Get
  End Property

  ''' <summary>
  ''' The first wrapper in collection order, or Nothing when no rows are wrapped.
  ''' </summary>
  Public ReadOnly Property FirstRow() As TRow
    Get
      If Me.Rows.Count = 0 Then
        Return Nothing
      Else
        Return Me.Rows(0)
      End If
    End Get
  End Property

  ''' <summary>
  ''' Loads every row of the table and wraps the new ones; this is refused for tables flagged
  ''' ManyRowsExpected.
  ''' </summary>
  Protected Function LoadAllInternal() As Integer
    If Me.Table.ManyRowsExpected Then Throw New InvalidOperationException("Load cannot be used if the underlying table has ManyRowsExpected.")

    ' When nothing is loaded, no wrappers are added, but the existing count is still returned.
    If Me.Accessor.LoadData(Me.Context.Transaction, True) > 0 Then
      'Bestehende Zeilen übernehmen:
      For Each da As DataRow In Me.Accessor.FirstTable.Rows
        If Not Me.Rows.Contains(CType(da("ID"), Guid)) Then
          Me.Rows.Add(New TRow With {.BaseRow = da})
        End If
      Next
    End If
    ' Returns the total wrapper count, not the number loaded; e.g. with 2 wrappers and 5 loaded
    ' rows including those 2, 3 are added and 5 is returned.
    Return Me.Rows.Count
  End Function
  ''' <summary>
  ''' Searches only loaded wrappers under import-by-index and throws on a miss; otherwise a miss
  ''' falls back to the database and can end in Nothing.
  ''' </summary>
  Public Function Find(ByVal primaryKey As Guid) As TRow
    Dim result As TRow
    If Me.Context.ImportStyle = DataAccessorImportStyle.ImportByImportIndex Then
      result = (From row As TRow In Me.Rows Where row.UniquePropertyValue = primaryKey).FirstOrDefault
      If result Is Nothing Then Throw New InvalidOperationException("With DataAccessorImportStyle.ImportByImportIndex, only already loaded rows can be found by primary key.")
    Else
      'Primärschlüssel bei Normalfall:
      result = Me.Rows(primaryKey)
      If result Is Nothing Then
        ' FindRow places any hit into the accessor's table, which is why the wrapper collection is
        ' consulted again below.
        Dim da As DataRow = Me.Accessor.FindRow(Me.Context.Transaction, primaryKey)
        ' For ordinary tables, SynchronizeRows wraps whatever FindRow loaded before the Guid is
        ' looked up again; for ManyRowsExpected tables only the single found row is wrapped.
        If Not Me.Table.ManyRowsExpected Then
          'Load-By-PK erlaubt die Erfassung aller noch nicht geladenen Zeilen
          Me.SynchronizeRows()
          result = Me.Rows(primaryKey)
        ElseIf da IsNot Nothing Then
          result = Me.Rows.Add(New TRow With {.BaseRow = da})
        End If
      End If
    End If
    Return result
  End Function


  ''' <summary>
  ''' Resolves one wrapper through a unique index of this table, with key values given in the
  ''' index's field order.
  ''' </summary>
  Private Function FindByUniqueIndexInternal(ByVal index As Index, ByVal ParamArray keyValues() As Object) As TRow
    If index Is Nothing Then Throw New ArgumentNullException("index")
    If index.Parent IsNot Me.Table Then Throw New ArgumentException("index must belong to Table", "index")
    If keyValues Is Nothing Then Throw New ArgumentNullException("keyValues")

    ' Exactly one value per index field is required; e.g. a two-field index needs two values, and
    ' an empty list is always rejected.
    If keyValues.Length = 0 OrElse keyValues.Length <> index.Fields.Count Then
      Throw New ArgumentException("keyValues must have exactly as many arguments as the index has IndexFields.", "keyValues")
    End If


    'Finds the first row with its corresponding DataRow (matching index) of type TTableRow.
    Dim idxFields() As Field = (From idxField As IndexField In index.Fields Select idxField.Field).ToArray
    Dim dbKeyValues(idxFields.Count - 1) As Object
    For i As Integer = 0 To idxFields.Count - 1
      ' Each value is converted by its own field, so the comparisons below are made on database
      ' representations.
      dbKeyValues(i) = idxFields(i).ConvertToDatabaseRepresentation(keyValues(i))
    Next

    ' Under import-by-index the import key is first searched in the local table with Rows.Find,
    ' which uses the DataTable's primary key; only a local miss goes to the database.
    If index Is Me.Table.ImportIndex AndAlso Me.Context.ImportStyle = DataAccessorImportStyle.ImportByImportIndex Then
      Dim da As DataRow = Me.Accessor.FirstTable.Rows.Find(dbKeyValues)
      ' A local hit returns the wrapper that shares that exact DataRow instance.
      If da IsNot Nothing Then Return (From row As TRow In Me.Rows Where row.BaseRow Is da).First
      da = Me.Accessor.FindRow(Me.Context.Transaction, dbKeyValues)
      Return If(da Is Nothing, Nothing, Me.Rows.Add(New TRow With {.BaseRow = da}))
    Else
      ' Every other index goes through FindRows with maxRows 1, which loads and wraps the row if
      ' it is not yet present.
      Return (Me.FindRows(idxFields, dbKeyValues, 1, False).FirstOrDefault)
    End If
  End Function
  Public Function FindByImportIndexUntyped(ByVal ParamArray keyValues() As Object) As TRow
    ' The ParamArray is forwarded as a single array, so the values are not wrapped a second time.
    Return Me.FindByUniqueIndexInternal(Me.Table.ImportIndex, keyValues)
  End Function
  Public Function FindByRowDescribingIndexUntyped(ByVal ParamArray keyValues() As Object) As TRow
    Return Me.FindByUniqueIndexInternal(Me.Table.RowDescribingIndex, keyValues)
  End Function
  Public Function FindByDefaultIndexUntyped(ByVal ParamArray keyValues() As Object) As TRow
    Return Me.FindByUniqueIndexInternal(Me.Table.DefaultIndex, keyValues)
  End Function

  ''' <summary>
  ''' Counts keys that resolve through Find, which also loads them; a repeated key is counted each
  ''' time, and under import-by-index an unloaded key makes Find throw.
  ''' </summary>
  Public Overrides Function Load(ByVal ParamArray primaryKeys() As Guid) As Integer
    Dim result As Integer
    For Each primaryKey As Guid In primaryKeys
      If Me.Find(primaryKey) IsNot Nothing Then
        result += 1
      End If
    Next
    Return result
  End Function


  Public Overrides Sub Save()
    ' Writes all changes within the context's transaction, then re-syncs the wrappers with the
    ' rows.
    Me.Accessor.SaveData(Me.Context.Transaction, True)
    Me.SynchronizeRows()
  End Sub
  Public Overrides Sub Save(ByVal rowState As DataRowState, ByVal autoMergeOrForget As Boolean)
    ' Writes only rows in the given state; autoMergeOrForget is passed through, and the wrappers
    ' are re-synced afterwards as in the other Save.
    Me.Accessor.SaveData(Me.Context.Transaction, rowState, autoMergeOrForget)
    Me.SynchronizeRows()
  End Sub
  Public Overrides Function MergeAndAcceptChangesForCommit() As Boolean
    Return Me.Accessor.MergeAndAcceptChangesForCommit
  End Function
  Public Overrides Sub ForgetChangesForRollback()
    Me.Accessor.ForgetChangesForRollback()
  End Sub

  ''' <summary>
  ''' Reloads current data through a separate DataAccessor and merges it into this accessor's table;
  ''' the count returned is rows found, not wrappers held.
  ''' </summary>
  Public Function RefreshRows() As Integer
    ' The temporary accessor is built on the table alone, so the context's import style is not
    ' applied; the transaction is passed on each call instead.
    Dim da As New DataAccessor(Me.Table)
    da.IgnoreArbitraryRestrictions = Me.IgnoreArbitraryRestrictions

    Dim numRowsFound As Integer
    ' For ManyRowsExpected tables each key already wrapped is fetched one by one, so only rows
    ' already present get refreshed.
    If Me.Table.ManyRowsExpected Then
      'Spezialfall Bulk Load By Column: Es können z.B. 1500 PKs in Auftrag gegeben werden. Die werden vom DA tatsächlich so geladen.
      'Aber: Bekanntlich kann man solche "grossen" Auslesen nicht über InStr zu einer WHERE-Klausel kombinieren oder gar offenen
      'Transaktionen vereinbaren.
      'ManyRowsExpected bedeutet, dass das DA nur bei einem PK und mehreren Datensätzen Where x in (...) bauen darf.
      'Deshalb muss der PK jetzt hier bei der GA als Vorgaben zum Load-by-PK wiederholt ausgerufen werden.
      For Each primaryKey In (From r As TRow In Me.Rows Select r.UniquePropertyValue).ToArray
        If da.FindRow(Me.Context.Transaction, primaryKey) IsNot Nothing Then numRowsFound += 1
      Next
    Else
      numRowsFound = da.LoadData(Me.Context.Transaction)
    End If

    With Me.Accessor.FirstTable
      .Merge(da.FirstTable)
      ' After the merge every row is marked Unchanged, including rows edited locally before the
      ' refresh, so pending edits are no longer seen as changes by Save.
      .AcceptChanges()
    End With

    Me.SynchronizeRows()
    Return numRowsFound
  End Function

  Public Function AddRow() As TRow
    ' Creates a row with NewRow and registers it in both the accessor and the wrapper collection.
    Return Me.AddRow(Me.NewRow)
  End Function

  ''' <summary>
  ''' A new row of the accessor's table, wrapped in a TRow; it is not yet added (see AddRow).
  ''' </summary>
  Public Function NewRow() As TRow
    ' NewRow comes from the accessor, so the row has that accessor's table and columns.
    Return New TRow With {.BaseRow = Me.Accessor.NewRow()}
  End Function

  ''' <summary>
  ''' row.BaseRow must already be set, for example by NewRow, or the collection's Validate throws;
  ''' the DataRow is added to the accessor before the wrapper is added.
  ''' </summary>
  Public Function AddRow(ByVal row As TRow) As TRow
    If row Is Nothing Then Throw New ArgumentNullException("row")
    Me.Accessor.AddRow(row.BaseRow)
    Me.Rows.Add(row)
    Return row
  End Function

  ''' <summary>
  ''' Counts wrappers, which equals the number of live DataRows only right after a SynchronizeRows.
  ''' </summary>
  Public Overrides ReadOnly Property RowCount() As Integer
    Get
      Return Me.Rows.Count
    End Get
  End Property

#Region "Find-Methods"
  ''' <summary>
  ''' Keys that cannot be found are skipped, and results keep the order of the input keys.
  ''' </summary>
  Public Function Find(ByVal primaryKeys As IEnumerable(Of Guid)) As NonNullItemsCollection(Of TRow)
    If primaryKeys Is Nothing Then Throw New ArgumentNullException("primaryKeys")
    Dim result As New NonNullItemsCollection(Of TRow)
    For Each primaryKey As Guid In primaryKeys
      Dim row As TRow = Me.Find(primaryKey)
      If row IsNot Nothing Then result.Add(row)
    Next
    Return result
  End Function

  Public Function FindRows(ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    ' Each FindRows overload first queries matching primary keys, then resolves them through Find,
    ' which loads and wraps rows not yet present.
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal fields() As Field, ByVal comparisons() As ComparisonType, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fields, comparisons, fieldValues, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal fields() As Field, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fields, fieldValues, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal field As Field, ByVal comparison As ComparisonType, ByVal value As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, field, comparison, value, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal field As Field, ByVal value As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, field, value, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal fieldNames() As String, ByVal comparisons() As ComparisonType, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldNames, comparisons, fieldValues, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal fieldNames() As String, ByVal fieldValues() As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldNames, fieldValues, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal fieldName As String, ByVal comparison As ComparisonType, ByVal fieldValue As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldName, comparison, fieldValue, maxRows, sortedResults))
  End Function
  Public Function FindRows(ByVal fieldName As String, ByVal fieldValue As Object, ByVal maxRows As Integer, ByVal sortedResults As Boolean) As NonNullItemsCollection(Of TRow)
    Return Me.Find(Me.Table.FindPrimaryKeys(Me.Context.Transaction, Me.IgnoreArbitraryRestrictions, fieldName, fieldValue, maxRows, sortedResults))
  End Function
#End Region
End Class
