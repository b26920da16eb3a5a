' Provides generated data-gate classes with two bases: one calls a single database procedure with
' validated parameter values, and one is a context that owns or borrows a connection and
' transaction. The context hands out one table accessor per table and one procedure accessor per
' procedure. A procedure accessor keeps its parameter values in an object array and checks each
' assignment against the parameter's field template. It then passes the array and its context's
' transaction to a ProcedureAccessor to load, read or execute. The context saves table accessors
' in creatable table order: deletes from last to first, then inserts and updates from first to
' last, then merge and row synchronization, and on any failure every accessor forgets its changes
' before the exception is rethrown. Disposing a context that owns an uncommitted connection rolls
' it back, flushes the reference data cache and closes the connection.
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Collections.Concurrent
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.Utilities.Reflection

''' <summary>
''' Base for typed procedure wrappers: derived classes pass their Procedure to the constructor and
''' build typed properties on GetTypedValue, SetTypedValue and the rich/poor conversions, all of
''' which go through the index-based UntypedValue, so validation happens in one place.
''' </summary>
Public MustInherit Class DataGateProcedureAccessorBase
    Implements IParented(Of DataGateContextBase)

#Region "Self-referencing setup"

    ''' <summary>
    ''' Order matters: myProcedure must be set before ResetParameterValues, which reads
    ''' Procedure.Usage and GetParameterArray, and the ProcedureAccessor that runs the statements is
    ''' built last from the same Procedure.
    ''' </summary>
    Protected Sub New(ByVal procedure As Procedure)

        If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
        myProcedure = procedure
        ResetParameterValues()

        myProcedureAccessor = New ProcedureAccessor(myProcedure)
    End Sub

    Private myAccessor As DataGateContextBase
    Private myProcedure As Procedure
    ''' <summary>
    ''' One slot per procedure parameter in declaration order; it stays Nothing for SelectView
    ''' procedures, which is why the execution paths and GetParameterValues check for Nothing.
    ''' </summary>
    Private myParameters As Object()

    Private myProcedureAccessor As ProcedureAccessor
#End Region

#Region "Parameters"
    Public ReadOnly Property Procedure As Procedure
        Get
            Return myProcedure
        End Get
    End Property

    ''' <summary>
    ''' Index-based accessor that every other getter and setter goes through; an index below 0 or at
    ''' or above the array length throws.
    ''' </summary>
    Default Public Property UntypedValue(ByVal parameterIndex As Integer) As Object
        Get
            If parameterIndex < 0 OrElse parameterIndex >= myParameters.Length Then Throw New ArgumentOutOfRangeException("index")
            Return myParameters(parameterIndex)
        End Get
        Set(ByVal value As Object)
            If parameterIndex < 0 OrElse parameterIndex >= myParameters.Length Then Throw New ArgumentOutOfRangeException("index")
            ' The parameter's field template decides validity: a non-empty message rejects the
            ' value and nothing is stored, so the previous value stays in place.
            Dim errorMessage As String = myProcedure.Parameters.Item(parameterIndex).Template.GetValueErrorMessage(value)
            If String.IsNullOrEmpty(errorMessage) Then
                ' Enumeration parameters are stored as their Integer value, so an enum member
                ' assigned here reads back as an Integer; DBNull is excluded because CType would
                ' fail on it.
                If Not Convert.IsDBNull(value) AndAlso TypeOf myProcedure.Parameters.Item(parameterIndex).Template Is EnumerationField Then
                    myParameters(parameterIndex) = CType(value, Integer)
                Else
                    myParameters(parameterIndex) = value
                End If
            Else
                Throw New PropertyValueException(errorMessage, "UntypedValue")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Linear search using the language's string equality; the first matching parameter wins, and a
    ''' name that matches no parameter throws.
    ''' </summary>
    Private Function GetParameterIndex(ByVal parameterName As String) As Integer

        If String.IsNullOrEmpty(parameterName) Then Throw New ArgumentNullException("parameterName")

        For index As Integer = 0 To myProcedure.Parameters.Count - 1
            If myProcedure.Parameters(index).Name = parameterName Then
                Return index
            End If
        Next

        Throw New ArgumentNullException("parameterName", "parameterName must be identical to one of the procedure parameter's names.")
    End Function

    ''' <summary>
    ''' Resolves the name to an index on every access, then reuses the index-based validation path.
    ''' </summary>
    Default Public Property UntypedValue(ByVal parameterName As String) As Object
        Get
            Return UntypedValue(GetParameterIndex(parameterName))
        End Get
        Set(ByVal value As Object)
            UntypedValue(GetParameterIndex(parameterName)) = value
        End Set
    End Property

    Protected Function GetTypedValue(Of T)(ByVal parameterIndex As Integer) As T
        Return CType(UntypedValue(parameterIndex), T)
    End Function

    ''' <summary>
    ''' Returns nullValue when the slot holds Nothing or DBNull, so a value type such as Integer can
    ''' report a chosen sentinel, for example -1, instead of failing the cast.
    ''' </summary>
    Protected Function GetTypedValue(Of T)(ByVal parameterIndex As Integer, ByVal nullValue As T) As T
        Dim polar As Object = UntypedValue(parameterIndex)
        If polar Is Nothing OrElse Convert.IsDBNull(polar) Then
            Return nullValue
        Else
            Return CType(polar, T)
        End If
    End Function

    ''' <summary>
    ''' Both Nothing and DBNull give an empty Nullable; any other value is cast to T and wrapped.
    ''' </summary>
    Protected Function GetNullableValue(Of T As Structure)(ByVal parameterIndex As Integer) As Nullable(Of T)
        Dim polar As Object = UntypedValue(parameterIndex)
        Dim result As Nullable(Of T)
        If polar IsNot Nothing AndAlso Not Convert.IsDBNull(polar) Then
            result = New Nullable(Of T)(CType(polar, T))
        End If

        Return result
    End Function

    ''' <summary>
    ''' Nothing is written as DBNull.Value; for a value type T the Nothing check is false, so a 0 is
    ''' stored as 0, and the overload with nullValue is needed to map a sentinel to DBNull.
    ''' </summary>
    Protected Sub SetTypedValue(Of T)(ByVal parameterIndex As Integer, ByVal value As T)
        If value Is Nothing Then
            UntypedValue(parameterIndex) = DBNull.Value
        Else
            UntypedValue(parameterIndex) = value
        End If
    End Sub

    ''' <summary>
    ''' Both Nothing and the sentinel map to DBNull: with nullValue 0, passing 0 stores DBNull.Value
    ''' and passing 5 stores 5.
    ''' </summary>
    Protected Sub SetTypedValue(Of T)(ByVal parameterIndex As Integer, ByVal value As T, ByVal nullValue As T)
        If value Is Nothing OrElse value.Equals(nullValue) Then
            UntypedValue(parameterIndex) = DBNull.Value
        Else
            UntypedValue(parameterIndex) = value
        End If
    End Sub

    ''' <summary>
    ''' Returns a shallow copy, so callers can't replace entries in the stored array; a procedure
    ''' without an array yields an empty array.
    ''' </summary>
    Public Function GetParameterValues() As Object()
        If myParameters Is Nothing Then
            Return New Object() {}
        Else
            Return CType(myParameters.Clone, Object())
        End If
    End Function

    ''' <summary>
    ''' Assigns through UntypedValue, so each value is validated and enum-converted, and the count
    ''' must match exactly, for example three values for three parameters. Values are assigned in
    ''' order, so a failure at index 2 leaves indexes 0 and 1 already replaced.
    ''' </summary>
    Public Sub ImportParameterValues(ByVal values As Object())
        If myParameters Is Nothing Then
            If values IsNot Nothing AndAlso values.Length > 0 Then Throw New ArgumentException("This procedure does not have parameters.")
        Else
            If values Is Nothing Then Throw New ArgumentNullException("values")
            If values.Length <> myParameters.Length Then Throw New ArgumentException(String.Format("Only exactly {0} values must be passed.", myParameters.Length), "values")
            For index As Integer = 0 To myParameters.Length - 1
                UntypedValue(index) = values(index)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The parameter template must implement IDataGateRichTyped with exactly these type arguments,
    ''' or the cast throws InvalidCastException.
    ''' </summary>
    Protected Function ConvertToRich(Of TPoor, TRich)(ByVal parameterIndex As Integer, ByVal value As TPoor) As TRich
        Dim prop As IDataGateRichTyped(Of TPoor, TRich) = CType(myProcedure.Parameters(parameterIndex).Template, IDataGateRichTyped(Of TPoor, TRich))
        Return prop.ConvertToRich(value)
    End Function

    Protected Function ConvertToPoor(Of TPoor, TRich)(ByVal parameterIndex As Integer, ByVal value As TRich) As TPoor
        Dim prop As IDataGateRichTyped(Of TPoor, TRich) = CType(myProcedure.Parameters(parameterIndex).Template, IDataGateRichTyped(Of TPoor, TRich))
        Return prop.ConvertToPoor(value)
    End Function

    ''' <summary>
    ''' Formats with the parent's transaction when a context is attached, otherwise with the
    ''' template's overload that takes no transaction.
    ''' </summary>
    Public Function FormatParameterValue(ByVal parameterIndex As Integer) As String

        Dim value As Object = UntypedValue(parameterIndex)
        If Parent Is Nothing Then
            Return myProcedure.Parameters(parameterIndex).Template.FormatValue(value)
        Else
            Return myProcedure.Parameters(parameterIndex).Template.FormatValue(Parent.Transaction, value)
        End If
    End Function


#End Region

#Region "Working with the database"

    ''' <summary>
    ''' Without a context the ProcedureAccessor calls receive Nothing as transaction.
    ''' </summary>
    Private Function GetTransactionToUse() As IDbTransaction

        If Parent Is Nothing Then
            Return Nothing
        Else
            Return Parent.Transaction
        End If
    End Function

    ''' <summary>
    ''' Picks the LoadData overload by whether a parameter array exists; the loaded results are read
    ''' back through DataInternal, FirstTableInternal and FirstRowInternal.
    ''' </summary>
    Protected Function LoadDataInternal() As Integer

        If myParameters Is Nothing Then
            Return myProcedureAccessor.LoadData(GetTransactionToUse, False)
        Else
            Return myProcedureAccessor.LoadData(GetTransactionToUse, False, myParameters)
        End If
    End Function

    ''' <summary>
    ''' An empty array stands in for a missing parameter array, so ExecuteReader is always called
    ''' with an array.
    ''' </summary>
    Protected Function ExecuteReaderInternal() As IDataReader

        If myParameters Is Nothing Then
            Return myProcedureAccessor.ExecuteReader(GetTransactionToUse, New Object() {})
        Else
            Return myProcedureAccessor.ExecuteReader(GetTransactionToUse, myParameters)
        End If
    End Function

    Protected Function ExecuteProcedureInternal() As Integer

        If myParameters Is Nothing Then
            Return myProcedureAccessor.ExecuteProcedure(GetTransactionToUse)
        Else
            Return myProcedureAccessor.ExecuteProcedure(GetTransactionToUse, myParameters)
        End If
    End Function

    Protected ReadOnly Property DataInternal() As DataSet
        Get
            Return myProcedureAccessor.Data
        End Get
    End Property

    Protected ReadOnly Property FirstTableInternal() As DataTable
        Get
            Return myProcedureAccessor.FirstTable
        End Get
    End Property

    Protected ReadOnly Property FirstRowInternal() As DataRow
        Get
            Return myProcedureAccessor.FirstRow
        End Get
    End Property
#End Region

#Region "Clearing and Resetting"

    Public Sub ClearData()
        myProcedureAccessor.ClearData()
    End Sub

    ''' <summary>
    ''' SelectView procedures keep their current array, which is Nothing after construction; all
    ''' others get a fresh array from GetParameterArray, which discards any values set so far.
    ''' </summary>
    Public Sub ResetParameterValues()
        If Procedure.Usage <> ProcedureUsage.SelectView Then
            myParameters = Procedure.GetParameterArray
        End If
    End Sub

    ''' <summary>
    ''' Clears loaded data first, then restores parameter defaults;
    ''' DataGateContextBase.ClearProcedures calls this for each procedure accessor.
    ''' </summary>
    Public Sub Clear()
        ClearData()
        ResetParameterValues()
    End Sub
#End Region

    Public Event ParentChanged As EventHandler Implements IParented(Of DataGateContextBase).ParentChanged

    Protected Sub OnParentChanged(ByVal e As EventArgs) Implements IParented(Of DataGateContextBase).OnParentChanged
        RaiseEvent ParentChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Write-once link to the context: once it holds a context, any later assignment throws, even
    ''' of the same context. Assigning Nothing while unset returns without raising ParentChanged,
    ''' and only the first real assignment raises it.
    ''' </summary>
    <SuppressMessage("Microsoft.Design", "CA1033:InterfaceMethodsShouldBeCallableByChildTypes")> _
    Public Property Parent() As DataGateContextBase Implements IParented(Of DataGateContextBase).Parent
        Get
            Return myAccessor
        End Get
        Set(ByVal value As DataGateContextBase)
            If myAccessor IsNot Nothing Then Throw New InvalidOperationException("ParentAccessor can only be set once.")
            If value Is myAccessor Then Return
            myAccessor = value
            OnParentChanged(EventArgs.Empty)
        End Set
    End Property

End Class

''' <summary>
''' Unit of work around one connection or transaction: it caches table and procedure accessors,
''' saves them in table order, and commits or, on Dispose, rolls back a transaction it owns.
''' </summary>
Public MustInherit Class DataGateContextBase
    Implements IDisposable


    ''' <summary>
    ''' Owns a new open connection and transaction; myRollbackOnDispose marks that ownership, so
    ''' Dispose rolls back unless Commit ran first.
    ''' </summary>
    Protected Sub New()
        myConnection = DefaultObjects.DBFactory.CreateConnection
        myConnection.Open()
        myTransaction = myConnection.BeginTransaction
        myImportStyle = DataAccessorImportStyle.NormalInsertUpdate
        myRollbackOnDispose = True
    End Sub

    ''' <summary>
    ''' Borrows the caller's transaction, which may be Nothing; myConnection stays Nothing, so
    ''' CanCommit is False and Dispose neither rolls back nor closes anything.
    ''' </summary>
    Protected Sub New(ByVal transaction As IDbTransaction)
        myTransaction = transaction
        myImportStyle = DataAccessorImportStyle.NormalInsertUpdate
    End Sub

    ''' <summary>
    ''' With enforceTransaction True and no transaction given, it owns a new connection and
    ''' transaction; in every other case it borrows the given one.
    ''' </summary>
    Protected Sub New(ByVal transaction As IDbTransaction, ByVal enforceTransaction As Boolean)

        If transaction Is Nothing AndAlso enforceTransaction Then
            myConnection = DefaultObjects.DBFactory.CreateConnection
            myConnection.Open()
            myTransaction = myConnection.BeginTransaction
            myRollbackOnDispose = True
        Else
            myTransaction = transaction
        End If
        myImportStyle = DataAccessorImportStyle.NormalInsertUpdate
    End Sub

    ''' <summary>
    ''' Always owns the connection; with useTransaction False no transaction is begun, so
    ''' Transaction is Nothing and Commit only closes the connection.
    ''' </summary>
    Protected Sub New(ByVal useTransaction As Boolean, ByVal importStyle As DataAccessorImportStyle)
        myConnection = DefaultObjects.DBFactory.CreateConnection
        myConnection.Open()
        If useTransaction Then myTransaction = myConnection.BeginTransaction
        myImportStyle = importStyle
        myRollbackOnDispose = True
    End Sub

    ''' <summary>
    ''' Owns a connection and begins its transaction at the requested isolation level.
    ''' </summary>
    Protected Sub New(ByVal isolationLevel As System.Data.IsolationLevel, ByVal importStyle As DataAccessorImportStyle)
        myConnection = DefaultObjects.DBFactory.CreateConnection
        myConnection.Open()
        myTransaction = myConnection.BeginTransaction(isolationLevel)
        myImportStyle = importStyle
        myRollbackOnDispose = True
    End Sub

    Protected Sub New(ByVal transaction As IDbTransaction, ByVal importStyle As DataAccessorImportStyle)
        myTransaction = transaction
        myImportStyle = importStyle
    End Sub

    ''' <summary>
    ''' Same fallback rule as the two-argument enforceTransaction constructor, plus an explicit
    ''' import style.
    ''' </summary>
    Protected Sub New(ByVal transaction As IDbTransaction, ByVal enforceTransaction As Boolean, ByVal importStyle As DataAccessorImportStyle)

        If transaction Is Nothing AndAlso enforceTransaction Then
            myConnection = DefaultObjects.DBFactory.CreateConnection
            myConnection.Open()
            myTransaction = myConnection.BeginTransaction
            myRollbackOnDispose = True
        Else
            myTransaction = transaction
        End If
        myImportStyle = importStyle
    End Sub


    ''' <summary>
    ''' One accessor per Table; this dictionary is also the lock object for creating table and
    ''' procedure accessors, for saving and for clearing tables.
    ''' </summary>
    Private myAccessors As ConcurrentDictionary(Of Table, DataGateAccessorBase) = New ConcurrentDictionary(Of Table, DataGateAccessorBase)
    Private myConnection As IDbConnection
    Private myTransaction As IDbTransaction
    ''' <summary>
    ''' True only while the context owns a connection that hasn't been committed; Commit clears it,
    ''' and Dispose reads it to decide on rollback and the cache flush.
    ''' </summary>
    Private myRollbackOnDispose As Boolean
    Private myIgnoreArbitraryRestrictions As Boolean

    ''' <summary>
    ''' Fetched from the application description on the first save or finish pass and reused
    ''' afterwards.
    ''' </summary>
    Private myTablesInCreatableOrder As TableCollection


    Private Sub EnsureTablesInCreatableOrder()
        If myTablesInCreatableOrder Is Nothing Then
            myTablesInCreatableOrder = DefaultObjects.ApplicationDescription.Database.TablesInCreatableOrder
        End If
    End Sub

    ''' <summary>
    ''' Setting it pushes the value to every accessor created so far; EnsureAccessor copies it into
    ''' accessors created later.
    ''' </summary>
    Public Property IgnoreArbitraryRestrictions() As Boolean
        Get
            Return myIgnoreArbitraryRestrictions
        End Get
        Set(ByVal value As Boolean)
            myIgnoreArbitraryRestrictions = value
            SyncLock myAccessors
                For Each accessor As DataGateAccessorBase In myAccessors.Values
                    accessor.IgnoreArbitraryRestrictions = value
                Next
            End SyncLock
        End Set
    End Property


    Private myImportStyle As DataAccessorImportStyle
    Public ReadOnly Property ImportStyle As DataAccessorImportStyle
        Get
            Return myImportStyle
        End Get
    End Property

    Public ReadOnly Property Transaction As IDbTransaction
        Get
            Return myTransaction
        End Get
    End Property

    ''' <summary>
    ''' Double-checked creation: the unlocked ContainsKey check serves the common hit, and the
    ''' second check under the lock stops two threads from creating two accessors for one table. If
    ''' the cached accessor has a different TAccessor type, the cast throws.
    ''' </summary>
    Public Function EnsureAccessor(Of TAccessor As {DataGateAccessorBase, New})(ByVal table As Table) As TAccessor

        If table Is Nothing Then Throw New ArgumentNullException("table")
        If myAccessors.ContainsKey(table) Then Return CType(myAccessors(table), TAccessor)

        ' Lock the data access within this context 
        SyncLock myAccessors

            If myAccessors.ContainsKey(table) Then Return CType(myAccessors(table), TAccessor)
            Dim accessor As TAccessor = New TAccessor

            ' Context and the restriction flag are set before the accessor is put in the
            ' dictionary, so a reader on the unlocked path never sees it unconfigured.
            accessor.Context = Me
            accessor.IgnoreArbitraryRestrictions = myIgnoreArbitraryRestrictions
            myAccessors.Item(table) = accessor
            Return accessor

        End SyncLock

    End Function

    ''' <summary>
    ''' Lookup only: returns Nothing for a table that has no accessor yet instead of creating one.
    ''' </summary>
    Public Function GetAccessor(ByVal table As Table) As DataGateAccessorBase

        If table Is Nothing Then Throw New ArgumentNullException("table")
        If myAccessors.ContainsKey(table) Then
            Return myAccessors(table)
        Else
            Return Nothing
        End If
    End Function

    Private myProcedureAccessors As ConcurrentDictionary(Of Procedure, DataGateProcedureAccessorBase) = New ConcurrentDictionary(Of Procedure, DataGateProcedureAccessorBase)

    ''' <summary>
    ''' Same double-checked pattern as EnsureAccessor, also locking on myAccessors; the fresh
    ''' accessor has no Parent yet, so assigning this context passes the write-once check.
    ''' </summary>
    Public Function EnsureProcedureAccessor(Of TProcedureAccessor As {DataGateProcedureAccessorBase, New})(ByVal procedure As Procedure) As TProcedureAccessor

        If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
        If myProcedureAccessors.ContainsKey(procedure) Then Return CType(myProcedureAccessors(procedure), TProcedureAccessor)

        ' Lock the data access within this context 
        SyncLock myAccessors

            If myProcedureAccessors.ContainsKey(procedure) Then Return CType(myProcedureAccessors(procedure), TProcedureAccessor)
            Dim accessor As TProcedureAccessor = New TProcedureAccessor

            accessor.Parent = Me
            myProcedureAccessors.Item(procedure) = accessor
            Return accessor

        End SyncLock
    End Function

    ''' <summary>
    ''' Clears each cached table accessor but keeps it in the dictionary, so later EnsureAccessor
    ''' calls reuse it.
    ''' </summary>
    Public Sub ClearTables()
        SyncLock myAccessors
            For Each accessor As DataGateAccessorBase In myAccessors.Values
                accessor.Clear()
            Next
        End SyncLock
    End Sub

    Public Sub ClearProcedures()
        SyncLock myProcedureAccessors
            For Each accessor As DataGateProcedureAccessorBase In myProcedureAccessors.Values
                accessor.Clear()
            Next
        End SyncLock
    End Sub

    Public Sub Clear()
        ClearTables()
        ClearProcedures()
    End Sub

    ''' <summary>
    ''' Works inside the transaction and doesn't commit. For tables A, B and C in creatable order
    ''' the passes run: deletes C, B, A; inserts and updates A, B, C; merge and synchronize A, B, C.
    ''' </summary>
    Public Sub Save()

        SyncLock myAccessors

            ' Only tables that already have an accessor take part; tables this context never
            ' touched are skipped.
            EnsureTablesInCreatableOrder()

            ' Ermittele die nicht-null Accessoren in der Ordnung, die dem Datenbankschema entspricht.
            Dim accessorsWithCreatableOrder As List(Of DataGateAccessorBase) = myTablesInCreatableOrder.Where(Function(table As Table) myAccessors.ContainsKey(table)).Select(Function(table As Table) myAccessors(table)).ToList

            ' The list is built once, so all three passes and the rollback loop see the same
            ' accessors in the same order.
            Try
                ' Löschen-Versuche in obiger Reihenfolge vom letzten bis zum ersten Accessor
                For index As Integer = accessorsWithCreatableOrder.Count - 1 To 0 Step -1
                    ' Reverse order deletes rows of later tables before rows of earlier tables.
                    accessorsWithCreatableOrder(index).Save(DataRowState.Deleted, False)
                Next
                ' Versuche abhängige Speicherung in obiger Reihenfolge vom ersten bis zum letzten Accessor
                For index As Integer = 0 To accessorsWithCreatableOrder.Count - 1
                    ' Added and Modified rows are saved in one pass by combining the flags with
                    ' Or.
                    accessorsWithCreatableOrder(index).Save(DataRowState.Modified Or DataRowState.Added, False)
                Next

                For child = 0 To accessorsWithCreatableOrder.Count - 1
                    With accessorsWithCreatableOrder(child)
                        ' Runs only after every table's inserts and updates have succeeded, so no
                        ' accessor accepts its changes if a later table fails.
                        .MergeAndAcceptChangesForCommit()
                        ' Update all synchronized rows to the new data table layout and interrelation state. 
                        ' This cannot be done directly at the time of inserting or updating table rows, since some property values 
                        ' could still be fixed (by incorporating this rows changes into the DataSet structure) or updated (by assigning related
                        ' table rows from dependants) after this rows update.
                        .SynchronizeRows()
                    End With
                Next

            Catch ex As Exception
                ' Since the transaction will be rolled back anyway, we need to reject all accumulated changes
                ' in case this method is called again to save more changes.
                For child = 0 To accessorsWithCreatableOrder.Count - 1
                    accessorsWithCreatableOrder(child).ForgetChangesForRollback()
                Next
                ' A bare Throw rethrows the original exception with its stack trace.
                Throw
            End Try

        End SyncLock
    End Sub


    ''' <summary>
    ''' Runs FinishSaving on each existing accessor in creatable order; SaveAndFinishSaving calls it
    ''' right after Save, still before any Commit.
    ''' </summary>
    Public Sub FinishSaving()
        SyncLock myAccessors

            EnsureTablesInCreatableOrder()

            For Each table As Table In myTablesInCreatableOrder
                If myAccessors.ContainsKey(table) Then
                    myAccessors(table).FinishSaving()
                End If
            Next

        End SyncLock
    End Sub

    Public Sub SaveAndFinishSaving()
        Save()
        FinishSaving()
    End Sub


    ''' <summary>
    ''' Hands the exception, which may be Nothing, to each existing accessor's
    ''' FinishSavingAfterTransaction in creatable order; the caller decides when the transaction is
    ''' over.
    ''' </summary>
    Public Sub FinishSavingAfterTransaction(ByVal exception As Exception)

        SyncLock myAccessors

            EnsureTablesInCreatableOrder()

            For Each table As Table In myTablesInCreatableOrder
                If myAccessors.ContainsKey(table) Then
                    myAccessors(table).FinishSavingAfterTransaction(exception)
                End If
            Next

        End SyncLock
    End Sub

    ''' <summary>
    ''' True only for a context that owns its connection and hasn't committed or been disposed,
    ''' since both Commit and Dispose set myConnection to Nothing.
    ''' </summary>
    Public ReadOnly Property CanCommit As Boolean
        Get
            Return myConnection IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Clears the rollback flag before closing, so a later Dispose neither rolls back nor flushes
    ''' the reference data cache. The Finally sets myConnection to Nothing even if Close throws,
    ''' which makes CanCommit False and a second Commit throw.
    ''' </summary>
    Public Sub Commit()
        If myConnection Is Nothing Then Throw New InvalidOperationException("Commit is only allowed if no special transaction was used for this DataGateContext. Commit that transaction on itself or use a DataGateContext with an implicit transaction.")
        If myTransaction IsNot Nothing Then myTransaction.Commit()
        myRollbackOnDispose = False
        Try
            myConnection.Close()
        Finally
            myConnection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Close and Dispose share one path; Close only skips SuppressFinalize.
    ''' </summary>
    Public Sub Close()
        Dispose(True)
    End Sub

    Private disposedValue As Boolean = False        ' Redundante Aufrufe ermitteln

    ' Substituiert Close()
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Empties the table accessor cache so this context no longer references those
                ' accessors.
                myAccessors.Clear()
                If myConnection IsNot Nothing Then
                    Try
                        ' Rolls back only an owned transaction that wasn't committed; borrowed
                        ' transactions never get here because their myConnection is Nothing.
                        If myRollbackOnDispose AndAlso myTransaction IsNot Nothing Then
                            myTransaction.Rollback()
                        End If
                    Finally
                        ' The reference data cache is flushed only when the owned connection
                        ' was never committed, and the Finally makes this happen even if
                        ' Rollback throws.
                        If myRollbackOnDispose Then
                            ReferenceDataCache.Flush()
                            myRollbackOnDispose = False
                        End If
                        myTransaction = Nothing
                        Try
                            myConnection.Close()
                        Finally
                            myConnection = Nothing
                        End Try
                    End Try
                End If
            End If
        End If
        ' Set on every call, so a second Dispose or Close does nothing.
        Me.disposedValue = True
    End Sub

#Region "IDisposable Support"
    ' Dieser Code wird von Visual Basic hinzugefügt, um "Dispose" richtig zu implementieren.

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in "Dispose(ByVal disposing As Boolean)" Bereinigungscode ein. 
        Dispose(True)
        ' No finalizer is declared in this class, so SuppressFinalize matters only if a derived
        ' class adds one.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
