#Const CODE_ANALYSIS = True

''' ---------------------------------------------------------------------------------------------
''' <summary>
''' Provides access to DataSets for Single-Table or Multiple-Table Edit Views or Procedures.
''' </summary>
''' <remarks>
''' <para>For DataAccessors working on a single Table based on a single Edit View, the name of
''' the Table or the View can be given to the constructor. When using Multiple-Table Edit
''' Views, instantiate this class passing an Edit View.</para>
''' </remarks>
''' ---------------------------------------------------------------------------------------------
<System.Diagnostics.CodeAnalysis.SuppressMessageAttribute( _
 "Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")> _
Public Class DataAccessor
    Implements IUserInterfaceConnector

#Region " Events "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to catch the event when a column value has been checked. The checking basically 
    ''' triggers field-based business rules and row validators.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Event ColumnValueChecked As EventHandler(Of ColumnValueCheckedEventArgs)

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes the ColumnValueChecked event with the specified EventArgs object.
    ''' </summary>
    ''' <remarks>This method can be overridden in a derived class.</remarks>
    ''' <paramref name="e">The EventArgs object to pass.</paramref>
    ''' ---------------------------------------------------------------------------------------------
    Protected Sub OnColumnValueChecked(ByVal e As ColumnValueCheckedEventArgs)
        ' Handlers run before this returns. CheckRowDataIsValid reads ContinueAfterWarning
        ' from the same args object afterwards.
        RaiseEvent ColumnValueChecked(Me, e)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to catch the event when the UI should set the focus on a control.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Event UISetFocus As EventHandler(Of UISetFocusEventArgs)

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes the UISetFocus event with the specified EventArgs object.
    ''' </summary>
    ''' <remarks>This method can be overridden in a derived class.</remarks>
    ''' <paramref name="e">The EventArgs object to pass.</paramref>
    ''' ---------------------------------------------------------------------------------------------
    Protected Sub OnUISetFocus(ByVal e As UISetFocusEventArgs)
        RaiseEvent UISetFocus(Me, e)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to catch the event when the UI should set a control's state to enabled or disabled.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Event UIEnableControl As EventHandler(Of UIEnableControlEventArgs)

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes the UIEnableControl event with the specified EventArgs object.
    ''' </summary>
    ''' <remarks>This method can be overridden in a derived class.</remarks>
    ''' <paramref name="e">The EventArgs object to pass.</paramref>
    ''' ---------------------------------------------------------------------------------------------
    Protected Sub OnUIEnableControl(ByVal e As UIEnableControlEventArgs)
        RaiseEvent UIEnableControl(Me, e)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to catch the event when a message should be displayed to the user.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Event UIDisplayMessage As EventHandler(Of UIDisplayMessageEventArgs)

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes the UIDisplayMessage event with the specified EventArgs object.
    ''' </summary>
    ''' <remarks>This method can be overridden in a derived class.</remarks>
    ''' <paramref name="e">The EventArgs object to pass.</paramref>
    ''' ---------------------------------------------------------------------------------------------
    Protected Sub OnUIDisplayMessage(ByVal e As UIDisplayMessageEventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UIDisplayMessage(Me, e)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to catch the event when a confirmation for a command execution should be queried
    ''' from the user.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Event UIQueryConfirmation As EventHandler(Of UIQueryConfirmationEventArgs)
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes the UIQueryConfirmation event with the specified EventArgs object.
    ''' </summary>
    ''' <remarks>This method can be overridden in a derived class.</remarks>
    ''' <paramref name="e">The EventArgs object to pass.</paramref>
    ''' ---------------------------------------------------------------------------------------------
    Protected Sub OnUIQueryConfirmation(ByVal e As UIQueryConfirmationEventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UIQueryConfirmation(Me, e)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to catch the event when a Yes/No/Cancel answer should be queried from the user.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Event UIQueryYesNoCancel As EventHandler(Of UIQueryYesNoCancelEventArgs)
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes the UIQueryYesNoCancel event with the specified EventArgs object.
    ''' </summary>
    ''' <remarks>This method can be overridden in a derived class.</remarks>
    ''' <paramref name="e">The EventArgs object to pass.</paramref>
    ''' ---------------------------------------------------------------------------------------------
    Protected Sub OnUIQueryYesNoCancel(ByVal e As UIQueryYesNoCancelEventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent UIQueryYesNoCancel(Me, e)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Allows to catch the event when the value of a DataSet cell is changed.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Event DataChanged As EventHandler(Of DataColumnChangeEventArgs)

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes the DataChanged event with the specified EventArgs object.
    ''' </summary>
    ''' <paramref name="e">The EventArgs object to pass.</paramref>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub OnDataChanged(ByVal e As DataColumnChangeEventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent DataChanged(Me, e)
    End Sub

#End Region

#Region " Private members "

    Private myAdapter As IDbDataAdapter
    Private myData As DataSet
    Private mySaveSuccessful As Boolean, mySaveRolledBack As Boolean
    Private myEventHandlersAdded As Boolean
    Private mySuppressDataTableEvents As Boolean
    Private myIgnoreSetFocus As Boolean, myLoadTried As Boolean

    ' DataSets from all transactions that are considered to be completed are stored here.
    ' When the Save and Transaction is finished and the code states that modified values
    ' should be merged, the DataSets listed here are merged and NOT accepted. Then the 
    ' list is cleared.
    Private myChangedDataSets As New List(Of DataSet)

    ' To pass a value for the command timeout to Table Adapters.
    Private myCommandTimeoutSeconds As Integer

    Private _DbFactory As IDBFactory
    Private _IgnoreArbitraryRestrictions As Boolean

#End Region

#Region " Private methods "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Configures a DataSet.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub ConfigureDataSet()
        ' Invariant culture keeps string comparison, sorting and filter expressions in the
        ' DataSet independent of the user's culture. The Data setter applies it again to every
        ' assigned DataSet.
        myData.Locale = System.Globalization.CultureInfo.InvariantCulture
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Configures an IDbCommand for a DataAdapter.
    ''' </summary>
    ''' <param name="command">The <see cref="IDbCommand"/> to configure.</param>
    ''' <param name="connection">The <see cref="IDbConnection"/> to associate with the command.</param>
    ''' <param name="transaction">The <see cref="IDbTransaction"/> to associate with the command.</param>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub ConfigureCommand(ByVal command As IDbCommand, ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ' Any of the four adapter commands may be Nothing; those are skipped.
        If command IsNot Nothing Then
            command.Connection = connection
            command.Transaction = transaction
            ' Zero means no override. The command keeps whatever timeout it already has,
            ' including one set by an earlier call with a positive value.
            If myCommandTimeoutSeconds > 0 Then command.CommandTimeout = myCommandTimeoutSeconds
        End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Calls ConfigureCommand for all commands linked to the current Data Adapter.
    ''' </summary>
    ''' <param name="connection">The <see cref="IDbConnection"/> to associate with the commands.</param>
    ''' <param name="transaction">The <see cref="IDbTransaction"/> to associate with the commands.</param>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub ConfigureAdapter(ByVal connection As IDbConnection, ByVal transaction As IDbTransaction)
        ConfigureCommand(myAdapter.SelectCommand, connection, transaction)
        ConfigureCommand(myAdapter.InsertCommand, connection, transaction)
        ConfigureCommand(myAdapter.UpdateCommand, connection, transaction)
        ConfigureCommand(myAdapter.DeleteCommand, connection, transaction)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Finds the <see cref="ViewField"/> object that is represents the referenced DataRow and
    ''' DataColumn. If not found, Nothing is returned.
    ''' </summary>
    ''' <returns>The <see cref="ViewField"/> object for the given column, or <c>Nothing</c> if no
    ''' View is associated with this <see cref="DataAccessor"/>, or no field has been found.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Private Function FindField(ByVal row As DataRow, ByVal column As DataColumn) As ViewField
        If Me.View IsNot Nothing Then
            Dim viewTable As ViewTable
            ' The DataTable is looked up as a ViewPart by its name, which works because
            ' CreateTables names each table after its ViewPart. The first ViewTable with a
            ' display field of that column name wins.
            For Each viewTable In Me.View.ViewParts(row.Table.TableName).ViewTables
                Dim field As ViewField = viewTable.DisplayFields.FindByFieldName(column.ColumnName)
                If field IsNot Nothing Then Return field
            Next
        End If
        Return Nothing
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Decides, if either the specified Transaction or the DefaultTransaction should be used.
    ''' </summary>
    ''' <param name="providedTransaction">A Transaction passed as a Method parameter.</param>
    ''' <returns>Either the Default Transaction or the provided one.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Private Function GetTransactionToUse(ByVal providedTransaction As IDbTransaction) As IDbTransaction
        If providedTransaction Is Nothing Then
            Return DefaultTransaction
        Else
            Return providedTransaction
        End If
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Does the actual work of loading the Data the DataSet.
    ''' </summary>
    '''<param name="transaction">The DbTransaction to use. Can be <c>Nothing</c></param>
    ''' <param name="retainExistingData">Specifies, whether existing data in the DataSet should be kept upon loading.</param>
    ''' <param name="loadParameters">An array of parameters to use for the select according to the underlying DataAdapter's SelectCommand.</param>
    ''' ---------------------------------------------------------------------------------------------
    Private Function LoadDataInternal(ByVal transaction As IDbTransaction, ByVal retainExistingData As Boolean, ByVal loadParameters() As Object) As Integer
        ' Nothing falls back to DefaultTransaction. When that is also Nothing, the load uses a
        ' connection of its own.
        transaction = GetTransactionToUse(transaction)

        Dim connection As IDbConnection = Nothing
        ' Clearing happens before the restriction check below. A load that is then skipped
        ' still leaves the DataSet empty.
        If Not retainExistingData Then ClearData()
        ' When restriction values are not available, the whole load is skipped: nothing is
        ' filled, handlers are not added and the function returns 0.
        If Me.View Is Nothing OrElse IgnoreArbitraryRestrictions _
         OrElse Me.View.DemandArbitraryRestrictionValues(True) Then
            Dim createdConnection As Boolean

            ' Erzeugung der Connection
            If transaction Is Nothing Then
                ' The connection is left closed here. Fill opens a closed connection itself
                ' and closes it again, and the Finally block closes it as well.
                connection = Me.DbFactory.CreateConnection
                ConfigureAdapter(connection, Nothing)
                createdConnection = True
            Else
                ConfigureAdapter(transaction.Connection, transaction)
                createdConnection = False
            End If

            ' Execution der Datenauswahl
            Try
                Dim command As IDbCommand = myAdapter.SelectCommand

                ' Parameter setzen.
                Dim i As Integer
                ' Values are assigned by position. loadParameters must follow the order of the
                ' SelectCommand's parameters and cannot hold more values than there are
                ' parameters. An empty array leaves every parameter with the value it kept
                ' from the previous call.
                For i = 0 To loadParameters.Length - 1
                    CType(command.Parameters(i), IDbDataParameter).Value = loadParameters(i)
                Next
                command = Nothing

                ' Restriction parameters are set after the positional values. They overwrite
                ' any value passed at the same parameter.
                SetArbitraryRestrictionParameterValues(myAdapter.SelectCommand)
                ' Fill returns the number of rows added or refreshed. With retainExistingData
                ' and a primary key in place, rows with an existing key are refreshed rather
                ' than duplicated.
                LoadDataInternal = myAdapter.Fill(myData)
                myLoadTried = True

                ' Accessors built from search criteria have no tables until Fill creates them,
                ' so the key can only be set now. An existing key is left as it is.
                SetPrimaryKey()
            Finally
                If createdConnection Then
                    connection.Close()
                End If
            End Try

            ' A repeated load keeps the existing subscription, because AddHandlers checks its
            ' flag.
            AddHandlers()
        End If
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Creates tables in the DataSet according to View.
    ''' </summary>
    ''' <param name="data">The <see cref="DataSet"/> to create the Tables in.</param>
    ''' <param name="view">The <see cref="View"/> used for table creation.</param>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub CreateTables(ByVal data As DataSet, ByVal view As View)
        Dim dataTable As DataTable
        Dim viewPart As ViewPart
        For Each viewPart In view.ViewParts
            ' One DataTable per ViewPart, named after it. FindField, NewRow and
            ' CheckRowDataIsValid look up ViewParts by these names.
            dataTable = data.Tables.Add(viewPart.Name)
            Dim viewTable As ViewTable
            For Each viewTable In viewPart.ViewTables
                Dim viewField As ViewField
                For Each viewField In viewTable.DisplayFields
                    ' Columns from all ViewTables of a part go into one DataTable, so display
                    ' field names must be unique within a ViewPart. A repeated name makes
                    ' Columns.Add throw a DuplicateNameException.
                    dataTable.Columns.Add(viewField.Name, viewField.Field.DataType)
                Next
            Next
        Next
        ' Needs _View to be assigned and, for import accessors, _ImportStyle, before this
        ' call.
        SetPrimaryKey()

        ' Find first ViewTable of View.
        myTable = view.FirstViewTable.Table

        ' Add columns for RuntimeCalculators with output fields.
        Dim field As Field
        For Each field In myTable.RuntimeCalculators.GetAllOutputFields
            ' Registers the output fields of the main table's calculators. RemoveHandlers
            ' resets their values.
            RuntimeCalculatedValues.Add(field)
        Next
    End Sub

#Region " SetPrimaryKey "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' For all Tables the PrimaryKey is set, except if it's already set. This ensures that the 
    ''' Tables can be inserted, but nonetheless AutoSequences can be determined.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub SetPrimaryKey()

        ' Exisitert eine Tabelle ohne PrimaryKey, dann wird er bestimmt.
        If myData.Tables.Count > 0 AndAlso myData.Tables(0).PrimaryKey.Length = 0 AndAlso Me.View IsNot Nothing Then
            ' Only the first table is keyed, from the first ViewTable of the first ViewPart.
            ' Detail tables get no key here, and an existing key is never replaced. Outside an
            ' import, the key is the first display field, and only if that field is the
            ' table's primary key field.
            Dim viewTable As ViewTable = Me.View.ViewParts(0).ViewTables(0)
            If ImportStyle = DataAccessorImportStyle.ImportByImportIndex Then

                ' Import via Import Index.
                Dim dataColumn(viewTable.Table.ImportIndex.Fields.Count - 1) As DataColumn
                Dim i As Integer
                For i = 0 To viewTable.Table.ImportIndex.Fields.Count - 1
                    Dim field As Field = viewTable.Table.ImportIndex.Fields(i).Field
                    ' Key columns follow the order of the import index fields. Each field must
                    ' exist as a column in the first table.
                    dataColumn(i) = myData.Tables(0).Columns(field.Name)

                    ' Serversequenzen, die nullable sind, haben keinen Wert, also müssen die Constraints abgeschaltet werden.
                    ' Theoretisch können auch ungeeignete Felder im Index sein, aber das muss im Ruleset überwacht werden.
                    If field.IsServerDetermined OrElse field.IsNullable Then
                        ' Once switched off here, EnforceConstraints is not switched back on
                        ' by this class; SaveData only restores the value it found.
                        myData.EnforceConstraints = False
                    End If

                Next
                ' Assigning PrimaryKey also makes these columns unique and disallows DBNull in
                ' them.
                myData.Tables(0).PrimaryKey = dataColumn
            ElseIf viewTable.DisplayFields.Count > 0 _
            AndAlso viewTable.DisplayFields(0).Field Is viewTable.Table.PrimaryKeyField Then

                ' Import via Primary Key.
                myData.Tables(0).PrimaryKey = New DataColumn() _
                 {myData.Tables(0).Columns(viewTable.DisplayFields(0).Name)}
            End If
            viewTable = Nothing
        End If
    End Sub

#End Region

#Region " Add or Remove Event Handlers from DataTables "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Adds the eventHandlers to the table.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub AddHandlers()
        ' The flag keeps handlers from being attached twice, which would run every check and
        ' rule twice per change. Only tables present at this moment get handlers.
        If Not myEventHandlersAdded Then
            Dim table As DataTable
            For Each table In myData.Tables
                AddHandler table.ColumnChanging, AddressOf ColumnChangingEventHandler
                AddHandler table.ColumnChanged, AddressOf ColumnChangedEventHandler
            Next
            myEventHandlersAdded = True
        End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Removes the eventHandlers from the table.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub RemoveHandlers()
        If myEventHandlersAdded Then
            Dim table As DataTable
            For Each table In myData.Tables
                RemoveHandler table.ColumnChanging, AddressOf ColumnChangingEventHandler
                RemoveHandler table.ColumnChanged, AddressOf ColumnChangedEventHandler
            Next
            ' Reset here as well, so ClearData and assigning Data also clear the calculated
            ' output values.
            RuntimeCalculatedValues.ResetValues()
            myEventHandlersAdded = False
        End If
    End Sub

#End Region

#Region " SetArbitraryRestrictionParameterValues "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Set parameter values for Arbitrary Restriction expressions according to property
    ''' IgnoreArbitraryRestrictions.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Private Sub SetArbitraryRestrictionParameterValues(ByVal command As IDbCommand)
        If Me.View IsNot Nothing Then
            Dim are As ArbitraryRestrictionExpression
            ' Only the main table's restrictions are considered, and only those whose
            ' parameter exists in the command; the others are skipped.
            For Each are In Me.View.ViewParts(0).ViewTables(0).Table.ArbitraryRestrictionExpressions
                Dim parameterName As String = Me.DbFactory.GetParameterName(are.Restriction)
                If command.Parameters.Contains(parameterName) Then
                    Dim parameter As IDbDataParameter = CType(command.Parameters(parameterName), IDbDataParameter)
                    If Me.IgnoreArbitraryRestrictions Then
                        ' Ignored restrictions are passed as DBNull instead of keeping a value
                        ' from an earlier call.
                        parameter.Value = DBNull.Value
                    Else
                        are.Restriction.Demand(False)
                        parameter.Value = are.Restriction.Value
                    End If
                End If
            Next
        End If
    End Sub

#End Region

#Region " DataSet DataTableEventHandler "

    Private Sub ColumnChangingEventHandler(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)

        If Not mySuppressDataTableEvents Then
            Dim field As ViewField = FindField(e.Row, e.Column)
            If field IsNot Nothing Then

                ' Runs before the value is stored and checks the proposed value. The change is
                ' not cancelled on error: the value is stored and the message remains as a
                ' column error. An empty message clears that column error.
                ' GetValueErrorMessage must not return Nothing, since
                ' ColumnValueCheckedEventArgs rejects it.
                Dim errorMessage As String = field.Field.GetValueErrorMessage(e.ProposedValue)
                e.Row.SetColumnError(field.Name, errorMessage)
                OnColumnValueChecked(New ColumnValueCheckedEventArgs(field, True, errorMessage, RowValidatorAction.Abort))

            End If
        End If
    End Sub

    Private Sub ColumnChangedEventHandler(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)

        If Not (mySuppressDataTableEvents Or Me.View Is Nothing) Then
            If FieldBasedBusinessRulesEnabled Then
                ' A new cache is built for each change event. It is bound to
                ' DefaultTransaction, not to a transaction passed to some earlier call.
                Dim cache As New ReadOnlyRowCache(Me.DbFactory, Me.DefaultTransaction)
                Dim viewTable As ViewTable = Me.View.ViewParts(0).ViewTables(0)

                Dim field As ViewField = FindField(e.Row, e.Column)
                If field IsNot Nothing Then

                    ' Fire FieldBasedBusinessRules.
                    Dim fb As FieldBasedBusinessRuleBase
                    ' Rules come from the main table only, but the changed field may belong to
                    ' any ViewTable. A rule without a watched field runs on every change.
                    For Each fb In viewTable.Table.FieldBasedBusinessRules
                        If fb.Enabled AndAlso fb.IsApplicable(viewTable) _
                         AndAlso (fb.WatchedField Is Nothing OrElse fb.WatchedField Is field.Field) Then
                            Dim args As New FieldBasedBusinessRuleBase.ActionArgs( _
                             field.Field, e.ProposedValue, e.Row, Me, cache)
                            fb.Action(args)
                            If args.WasNewValueChanged Then
                                ' Writing back raises ColumnChanging and ColumnChanged again
                                ' for this column, so the checks and rules run once more with
                                ' the new value. A rule has to stop reporting a changed value
                                ' once the value has settled, or the events keep nesting.
                                e.Row.Item(field.Name) = args.NewValue
                            End If
                        End If
                    Next

                    ' Find RuntimeCalculators holding the field and calculate values.
                    If RuntimeCalculatorsEnabled Then
                        Dim runtimeCalculator As IRuntimeCalculator
                        For Each runtimeCalculator In Me.Table.RuntimeCalculators
                            ' Bitwise test: a calculator runs when its Invocations include
                            ' OnFieldValueChange. A missing or empty input list means that any
                            ' field change triggers it.
                            If (runtimeCalculator.Invocations And RuntimeCalculatorInvocations.OnFieldValueChange) _
                             <> RuntimeCalculatorInvocations.None _
                             AndAlso (runtimeCalculator.InputFieldsForOnFieldValueChangeInvocation Is Nothing _
                            OrElse runtimeCalculator.InputFieldsForOnFieldValueChangeInvocation.Count = 0 _
                            OrElse runtimeCalculator.InputFieldsForOnFieldValueChangeInvocation.Contains(field.Field)) Then

                                ' Passes Nothing as the transaction, whereas
                                ' InvokeRuntimeCalculators falls back to DefaultTransaction.
                                runtimeCalculator.Invoke(New RuntimeCalculatorInvocationArgs(Nothing, Me, e.Row))
                            End If
                        Next
                    End If
                End If
            End If

            ' Raised even when field-based rules are disabled, as long as events are not
            ' suppressed and a View exists.
            OnDataChanged(e)
        End If
    End Sub

#End Region

#End Region

#Region " Constructors "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor for a single Table based on the provided Table's edit View. 
    ''' If multiple Tables are referred to, the other DataAccessor constructor has to be used.
    ''' </summary>
    ''' <remarks>The Table's <see cref="Table.Enabled"/> property is not considered here.</remarks>
    ''' <param name="table">The <see cref="Table"/> to operate on.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal table As Table)
        If table Is Nothing Then Throw New ArgumentNullException("table")
        ' These constructors take the global DBFactory; the overloads with a dbFactory
        ' parameter choose another one.
        _DbFactory = DefaultObjects.DBFactory

        _View = table.EditView
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(Me.View, Nothing, False)
        CreateTables(myData, Me.View)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new Dataccessor for a single Table based on the provided Table's edit View. 
    ''' If multiple Tables are referred to, the other DataAccessor constructor has to be used.
    ''' </summary>
    ''' Thows an ArgumentNullException if table is Nothing.
    ''' <param name="table">The <see cref="Table"/> to operate on.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal table As Table, ByVal importStyle As DataAccessorImportStyle)
        If table Is Nothing Then Throw New ArgumentNullException("table")
        _DbFactory = DefaultObjects.DBFactory

        _View = table.EditView
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        ' CBool turns any non-zero ImportStyle value into True.
        myAdapter = Me.DbFactory.CreateDataAdapter(Me.View, Nothing, CBool(importStyle))
        ' Must be assigned before CreateTables. CreateTables calls SetPrimaryKey, which reads
        ' ImportStyle to pick the key columns.
        _ImportStyle = importStyle
        CreateTables(myData, Me.View)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor for a single Table with the provided name based on its edit
    ''' View.
    ''' If multiple Tables are referred to, the other DataAccessor constructor has to be used.
    ''' </summary>
    ''' <remarks>The Table's <see cref="Table.Enabled"/> property is not considered here.</remarks>
    ''' <param name="tableName">The name of the <see cref="Table"/> to operate on.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal tableName As String)
        If tableName Is Nothing OrElse tableName.Length = 0 Then _
         Throw New ArgumentNullException("table")
        _DbFactory = DefaultObjects.DBFactory

        ' The table is looked up by name in the global application description.
        _View = DefaultObjects.ApplicationDescription.Database.Tables(tableName).EditView
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(Me.View, Nothing, False)
        CreateTables(myData, Me.View)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor for a single Table with the provided name based on its edit
    ''' View. If multiple Tables are referred to, the other DataAccessor constructor has
    ''' to be used.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal tableName As String, ByVal importStyle As DataAccessorImportStyle)
        If tableName Is Nothing OrElse tableName.Length = 0 Then _
         Throw New ArgumentNullException("table")
        _DbFactory = DefaultObjects.DBFactory

        _View = DefaultObjects.ApplicationDescription.Database.Tables(tableName).EditView
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(Me.View, Nothing, CBool(importStyle))
        _ImportStyle = importStyle
        CreateTables(myData, Me.View)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor based on the specified Edit View.
    ''' </summary>
    ''' <param name="dbFactory">The <see cref="IDBFactory"/> to create database objects.</param>
    ''' <param name="view">The edit view based on one or multiple Tables.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal dbFactory As IDBFactory, ByVal view As View)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        If view Is Nothing Then Throw New ArgumentNullException("view")
        _DbFactory = dbFactory

        _View = view
        myData = New DataSet(view.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(view, Nothing, False)
        CreateTables(myData, view)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor based on the specified Edit View.
    ''' </summary>
    ''' <param name="dbFactory">The <see cref="IDBFactory"/> to create database objects.</param>
    ''' <param name="view">The <see cref="View"/> to be used.</param>
    ''' <param name="importStyle">One of the <see cref="DataAccessorImportStyle"/></param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal dbFactory As IDBFactory, ByVal view As View, ByVal importStyle As DataAccessorImportStyle)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        If view Is Nothing Then Throw New ArgumentNullException("view")
        _DbFactory = dbFactory

        _View = view
        myData = New DataSet(view.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(view, Nothing, CBool(importStyle))
        _ImportStyle = importStyle
        CreateTables(myData, view)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor based on the specified SearchCriteria.
    ''' </summary>
    ''' <param name="dbFactory">The <see cref="IDBFactory"/> to create database objects.</param>
    ''' <param name="criteria">The <see cref="SearchCriteriaCollection"/> to be used.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal dbFactory As IDBFactory, ByVal criteria As SearchCriteriaCollection)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        If criteria Is Nothing Then Throw New ArgumentNullException("criteria")
        _DbFactory = dbFactory

        _View = criteria.FindView
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        ' No tables are created here. The DataSet stays empty until the first load, so
        ' FirstTable returns Nothing, NewRow and AddRow need a load first, and the key is set
        ' only after Fill.
        myAdapter = Me.DbFactory.CreateDataAdapter(criteria, Nothing)

        ' Find first ViewTable of View.
        myTable = Me.View.FirstViewTable.Table
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor based on the specified SearchCriteria and with specified
    ''' fieldsToReturn.
    ''' </summary>
    ''' <param name="dbFactory">The <see cref="IDBFactory"/> to create database objects.</param>
    ''' <param name="criteria">The <see cref="SearchCriteriaCollection"/> to be used.</param>
    ''' <param name="fieldsToReturn">An array of <see cref="ViewField"/> objects to be returned.
    ''' Only <paramref name="fieldsToReturn"/> will be returned, no matter, what the mask specifies.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal dbFactory As IDBFactory, ByVal criteria As SearchCriteriaCollection, ByVal fieldsToReturn() As ViewField)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        If criteria Is Nothing Then Throw New ArgumentNullException("criteria")
        _DbFactory = dbFactory

        _Criteria = criteria
        _View = criteria.FindView
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(criteria, Nothing, fieldsToReturn)

        ' Find first ViewTable of View.
        myTable = Me.View.FirstViewTable.Table
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor based on the specified Edit View.
    ''' </summary>
    ''' <param name="dbFactory">The <see cref="IDBFactory"/> to create database objects.</param>
    ''' <param name="view">The <see cref="View"/> to be used.</param>
    ''' <param name="detailReferenceField">An optional <see cref="FieldTypes.ReferenceField"/> object, 
    ''' if the default filter fields should be used for the detail reference to Nothing.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal dbFactory As IDBFactory, ByVal view As View, ByVal detailReferenceField As FieldTypes.ReferenceField)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        If view Is Nothing Then Throw New ArgumentNullException("view")
        _DbFactory = dbFactory

        _View = view
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(view, Nothing, detailReferenceField)
        CreateTables(myData, view)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor for a Procedure.
    ''' </summary>
    ''' <param name="dbFactory">The <see cref="IDBFactory"/> to create database objects.</param>
    ''' <param name="procedure">The <see cref="Procedure"/> to use.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal dbFactory As IDBFactory, ByVal procedure As Procedure)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
        _DbFactory = dbFactory

        _Procedure = procedure
        ' Seeds the timeout from the procedure. A value of 0 leaves the commands' own timeout
        ' in place.
        myCommandTimeoutSeconds = procedure.CommandTimeoutSeconds
        myData = New DataSet(procedure.Name)
        ConfigureDataSet()
        ' A procedure accessor has no View, no Table and no DataTables. Methods that depend on
        ' the View, such as NewRow, FindRow and CheckRowDataIsValid, need a View-based
        ' accessor.
        myAdapter = Me.DbFactory.CreateDataAdapter(procedure, Nothing)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Constructs a new DataAccessor based on the specified Table's edit View.
    ''' </summary>
    ''' <param name="dbFactory">The <see cref="IDBFactory"/> to create database objects.</param>
    ''' <param name="table">The <see cref="Table"/> to use.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub New(ByVal dbFactory As IDBFactory, ByVal table As Table)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        If table Is Nothing Then Throw New ArgumentNullException("table")
        _DbFactory = dbFactory

        _View = table.EditView
        myData = New DataSet(Me.View.Name)
        ConfigureDataSet()

        myAdapter = Me.DbFactory.CreateDataAdapter(Me.View, Nothing, False)
        CreateTables(myData, Me.View)
    End Sub

#End Region

#Region " Properties "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The database factory for creating a DataSet.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property DbFactory() As IDBFactory
        Get
            Return _DbFactory
        End Get
    End Property

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' A "global" time-out for the load and save operations can be configured with this property.
    ''' </summary>
    ''' <value>The command timeout for the current DataAccessor.</value>
    ''' Thrown when CommandTimeoutSeconds is negative.
    ''' ---------------------------------------------------------------------------------------------
    Public Property CommandTimeoutSeconds() As Integer
        Get
            Return myCommandTimeoutSeconds
        End Get
        Set(ByVal value As Integer)
            ' Zero is allowed and means that the commands keep their own timeout.
            If value < 0 Then Throw New ArgumentOutOfRangeException("CommandTimeoutSeconds", _
             "CommandTimeoutSeconds kann nicht negativ sein.")
            myCommandTimeoutSeconds = value
        End Set
    End Property

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' When this property is set to <c>True</c>, Arbitrary Restriction expressions in the View
    ''' are ignored, otherwise Restrictions are passed to the underlying WhereClause.
    ''' </summary>
    ''' <value>True to ignore Arbitrary Restrictions; False otherwise.</value>
    ''' ---------------------------------------------------------------------------------------------
    Public Property IgnoreArbitraryRestrictions() As Boolean
        Get
            Return _IgnoreArbitraryRestrictions
        End Get
        Set(ByVal value As Boolean)
            ' Besides passing DBNull for every restriction parameter, this also lets
            ' LoadDataInternal load when DemandArbitraryRestrictionValues would return False.
            _IgnoreArbitraryRestrictions = value
        End Set
    End Property

#Region " Data & FirstTable Properties "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The <see cref="System.Data.DataSet"/> of the DataAccessor.
    ''' </summary>
    ''' <value>The DataAccessor's <see cref="System.Data.DataSet"/>.</value>
    ''' ---------------------------------------------------------------------------------------------
    Public Property Data() As DataSet
        Get
            Return myData
        End Get
        Set(ByVal Value As DataSet)
            ' Mappings and handlers belong to the old DataSet and are dropped first.
            ' RemoveHandlers walks myData.Tables, so it must run before myData is replaced.
            myAdapter.TableMappings.Clear()
            RemoveHandlers()

            If Value Is Nothing Then
                myData = New DataSet
            Else
                myData = Value

                Dim tableCounter As Integer
                Dim tableMapping As String
                Dim table As DataTable
                For Each table In myData.Tables
                    ' Result sets arrive as Table, Table1, Table2 and so on, and are mapped to
                    ' the given tables in order. For example, tables Orders and Items map as
                    ' Table to Orders and Table1 to Items.
                    tableMapping = "Table"
                    If tableCounter > 0 Then tableMapping &= tableCounter.ToString
                    myAdapter.TableMappings.Add(tableMapping, table.TableName)
                    tableCounter += 1
                Next
            End If
            ' Handlers are not reattached here. The next load, AddRow or AddNewRow attaches
            ' them to the new DataSet.
            ConfigureDataSet()
        End Set
    End Property

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the first Table in the DataSet.
    ''' </summary>
    ''' <value>The first <see cref="DataTable"/>.</value>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property FirstTable() As System.Data.DataTable
        Get
            If myData Is Nothing OrElse myData.Tables.Count = 0 Then Return Nothing
            Return myData.Tables(0)
        End Get
    End Property

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the first <see cref="DataRow"/> in the first Table.
    ''' </summary>
    ''' <value>The first <see cref="DataRow"/> in the DataAccessor.</value>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property FirstRow() As System.Data.DataRow
        Get
            Dim dt As DataTable = Me.FirstTable
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        End Get
    End Property

#End Region

    Private _Criteria As SearchCriteriaCollection
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The <see cref="SearchCriteriaCollection"/> used to create a DataAccessor, or <c>Nothing</c>
    ''' if the other DataAccessor constructors have been used.
    ''' </summary>
    ''' <value>The <see cref="SearchCriteriaCollection"/> or <c>Nothing</c>.</value>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property Criteria() As SearchCriteriaCollection
        Get
            Return _Criteria
        End Get
    End Property

#End Region

#Region " Data access methods (Load, Save) "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Removes all Rows from the DataSet and disposes them.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub ClearData()
        ' Resetting this flag makes the next FindRow miss query the database again.
        myLoadTried = False
        ' Dropping the queued copies keeps a later merge from bringing back rows that Clear
        ' removes.
        ForgetChangesForRollback()
        ' Handlers are unhooked before Clear and stay off until the next load or AddRow.
        RemoveHandlers()
        myData.Clear()
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database and puts it into the DataSet.<para/>
    ''' The DataSet is first cleared of any Rows.
    ''' </summary>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData() As Integer
        Return LoadData(False)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database and puts it into the DataSet.<para/>
    ''' </summary>
    ''' <param name="retainExistingData">Specifies, whether existing data in the DataSet should be kept upon loading.</param>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData(ByVal retainExistingData As Boolean) As Integer
        Return LoadData(retainExistingData, New Object() {})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database and puts it into the DataSet. Only the Row
    ''' corresponding to the Primary Key value specified in <paramref name="primaryKey"/> will be 
    ''' returned. This method is equivalent to calling LoadData(retainExistingData, New Object() {primaryKey}).
    ''' </summary>
    ''' <param name="retainExistingData">Specifies, whether existing data in the DataSet should be kept upon loading.</param>
    ''' <param name="primaryKey">The Primary Key for the desired Row.</param>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData(ByVal retainExistingData As Boolean, ByVal primaryKey As Guid) As Integer
        Return LoadData(retainExistingData, New Object() {primaryKey})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database and puts it into the DataSet. Any parameters
    ''' required for the Select are specified in the <paramref name="loadParameters"/> array.
    ''' </summary>
    ''' <param name="retainExistingData">Specifies, whether existing data in the DataSet should be kept upon loading.</param>
    ''' <param name="loadParameters">An array of parameters to use for the select according to the underlying DataAdapter's SelectCommand.</param>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData(ByVal retainExistingData As Boolean, ByVal ParamArray loadParameters() As Object) As Integer
        Return LoadDataInternal(Nothing, retainExistingData, loadParameters)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database using the specified DbTransaction and puts
    ''' it into the DataSet.
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use.</param>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData(ByVal transaction As IDbTransaction) As Integer
        Return LoadData(transaction, False)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database using the specified DbTransaction and puts
    ''' it into the DataSet.
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use.</param>
    ''' <param name="retainExistingData">Specifies, whether existing data in the DataSet should be kept upon loading.</param>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData(ByVal transaction As IDbTransaction, ByVal retainExistingData As Boolean) As Integer
        Return LoadData(transaction, retainExistingData, New Object() {})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database and puts it into the DataSet. Only the Row
    ''' corresponding to the Primary Key value specified in <paramref name="primaryKey"/> will be 
    ''' returned. This method is equivalent to calling 
    ''' LoadData(transaction, retainExistingData, New Object() {primaryKey}).
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use.</param>
    ''' <param name="retainExistingData">Specifies, whether existing data in the DataSet should be kept upon loading.</param>
    ''' <param name="primaryKey">The Primary Key for the desired Row.</param>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData(ByVal transaction As IDbTransaction, ByVal retainExistingData As Boolean, ByVal primaryKey As Guid) As Integer
        Return LoadData(transaction, retainExistingData, New Object() {primaryKey})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Fetches the data from the underlying Database using the specified DbTransaction and puts
    ''' it into the DataSet. Any parameters required for the Select are specified in the 
    ''' <paramref name="loadParameters"/> array.
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use.</param>
    ''' <param name="retainExistingData">Specifies, whether existing data in the DataSet should be kept upon loading.</param>
    ''' <param name="loadParameters">An array of parameters to use for the select according to the underlying DataAdapter's SelectCommand.</param>
    ''' <returns>The number of rows successfully refreshed in the DataSet.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function LoadData(ByVal transaction As IDbTransaction, ByVal retainExistingData As Boolean, ByVal ParamArray loadParameters() As Object) As Integer
        Return LoadDataInternal(transaction, retainExistingData, loadParameters)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves a Row from the DataSet based on the Primary Key value. This method is equivalent
    ''' to calling FindRow(Nothing, New Object() {primaryKey}).
    ''' </summary>
    ''' <param name="primaryKey">The primary key value of the row to find.</param>
    ''' <returns>A <see cref="DataRow"/>, or null if the row could not be loaded.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function FindRow(ByVal primaryKey As Guid) As DataRow
        Return FindRow(Nothing, primaryKey)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves a Row from the DataSet based on the Primary Key value.
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use. May be Nothing in which case the 
    ''' currently open Transaction will be used.</param>
    ''' <param name="primaryKey">The primary key value of the row to find.</param>
    ''' <returns>A <see cref="DataRow"/>, or null if the row could not be loaded.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function FindRow(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid) As DataRow
        Return FindRow(transaction, New Object() {primaryKey})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves a Row from the DataSet based the keyValues specified in <paramref name="keyValues"/>.
    ''' This method is equivalent to calling FindRow(Nothing, keyValues).
    ''' </summary>
    ''' <param name="keyValues">An array of values to use when looking for the Row.</param>
    ''' <returns>A <see cref="DataRow"/>, or null if the row could not be loaded.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function FindRow(ByVal ParamArray keyValues() As Object) As DataRow
        Return FindRow(Nothing, keyValues)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Retrieves a Row from the DataSet based the keyValues specified in <paramref name="keyValues"/>.
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use. May be Nothing in which case the 
    ''' currently open Transaction will be used.</param>
    ''' <param name="keyValues">An array of values to use when looking for the Row.</param>
    ''' <returns>A <see cref="DataRow"/>, or null if the row could not be loaded.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function FindRow(ByVal transaction As IDbTransaction, ByVal ParamArray keyValues() As Object) As DataRow
        transaction = GetTransactionToUse(transaction)
        ' Rows.Find needs a primary key on the first table and exactly one value per key
        ' column; without a key it throws a MissingPrimaryKeyException. SetPrimaryKey leaves
        ' the table without a key when the first display field is not the table's primary key
        ' field.
        Dim row As DataRow = Nothing
        If Me.FirstTable IsNot Nothing Then row = Me.FirstTable.Rows.Find(keyValues)
        If row Is Nothing Then

            ' If FilterFields was using DefaultValues we must not call LoadData for just any data access of the dal.
            If Me.View.HasFilterFields Then
                ' With filter fields, the key values are sent as positional select parameters.
                ' The SelectCommand's parameters must therefore start with the key, in the
                ' same order. Rows already loaded are kept.
                LoadData(transaction, True, keyValues)
            ElseIf Not myLoadTried Then
                ' Without filter fields, everything is loaded once. myLoadTried then stays
                ' True, so later misses return Nothing without another query until ClearData
                ' runs; LoadData without retainExistingData calls ClearData. The flag is set
                ' only after a successful Fill, so a load skipped for missing restriction
                ' values is tried again on the next miss.
                LoadData(transaction, True)
            End If

            ' Still Nothing if the database has no matching row.
            If Me.FirstTable IsNot Nothing Then row = Me.FirstTable.Rows.Find(keyValues)
        End If
        Return row
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader() As IDataReader
        Return ExecuteReader(CommandBehavior.Default, New Object() {})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' <param name="primaryKey">The Primary Key for the desired Row.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader(ByVal primaryKey As Guid) As IDataReader
        Return ExecuteReader(CommandBehavior.Default, New Object() {primaryKey})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' <param name="behavior">The CommandBehavior for the DataReader.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader(ByVal behavior As CommandBehavior) As IDataReader
        Return ExecuteReader(behavior, New Object() {})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' <param name="behavior">The CommandBehavior for the DataReader.</param>
    ''' <param name="primaryKey">The Primary Key for the desired Row.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader(ByVal behavior As CommandBehavior, ByVal primaryKey As Guid) As IDataReader
        Return ExecuteReader(behavior, New Object() {primaryKey})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' <param name="parameters">The values to pass to the Command's parameters.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader(ByVal ParamArray parameters() As Object) As IDataReader
        Return ExecuteReader(CommandBehavior.Default, parameters)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' <param name="behavior">The CommandBehavior for the DataReader.</param>
    ''' <param name="parameters">The values to pass to the Command's parameters.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader(ByVal behavior As CommandBehavior, ByVal ParamArray parameters() As Object) As IDataReader
        Return ExecuteReader(Nothing, behavior, parameters)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use.</param>
    ''' <param name="behavior">The CommandBehavior for the DataReader.</param>
    ''' <param name="parameters">The values to pass to the Command's parameters.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader(ByVal transaction As IDbTransaction, ByVal behavior As CommandBehavior, ByVal ParamArray parameters() As Object) As IDataReader
        transaction = GetTransactionToUse(transaction)

        ' Determine the connection to use and change the CommandBehavior accordingly.
        Dim connection As IDbConnection
        If transaction Is Nothing Then
            ' The reader owns a connection opened here: closing the reader closes the
            ' connection, so the caller must close or dispose the reader.
            behavior = behavior Or CommandBehavior.CloseConnection
            connection = Me.DbFactory.CreateConnection
        Else
            connection = transaction.Connection
        End If
        ConfigureAdapter(connection, transaction)

        Dim command As IDbCommand = myAdapter.SelectCommand

        ' Parameter setzen.
        Dim i As Integer
        For i = 0 To parameters.Length - 1
            CType(command.Parameters(i), IDbDataParameter).Value = parameters(i)
        Next
        SetArbitraryRestrictionParameterValues(myAdapter.SelectCommand)

        ' Opened explicitly because ExecuteReader needs an open connection, unlike Fill.
        If transaction Is Nothing Then connection.Open()
        Try
            ExecuteReader = command.ExecuteReader(behavior)

            ' Read the ParameterValues.
            For i = 0 To parameters.Length - 1
                Dim parameter As IDbDataParameter = _
                 CType(command.Parameters(i), IDbDataParameter)
                ' Values of non-input parameters are written back into the parameters array,
                ' so a caller passing its own array sees them.
                If parameter.Direction <> ParameterDirection.Input Then parameters(i) = parameter.Value
                parameter = Nothing
            Next
        Catch
            ' The connection is closed here only when the reader could not be created. On
            ' success it stays open together with the reader.
            If transaction Is Nothing Then connection.Close()
            Throw
        End Try

        command = Nothing
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the SelectCommand and returns a DataReader and attaches it to the
    ''' specified IDbTransaction. Use this method to retrieve values
    ''' not associated with a Table. For a work with DataTables, use LoadData instead.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteReader(ByVal transaction As IDbTransaction, ByVal ParamArray parameters() As Object) As IDataReader
        Return ExecuteReader(transaction, CommandBehavior.Default, parameters)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the Procedure of this DataAccessor without a Transaction. Can only be used
    ''' for "Execute"-Procedures with no OutputParameters. To use OutputParameters or get
    ''' Procedure return values, an instance of DataAccessor must be created for a Procedure
    ''' against which LoadData can be called.
    ''' </summary>
    ''' <returns>The Procedure's return value.</returns>
    ''' Thrown if the method is called on a DAL that has no Procedure specified or or a 
    ''' Procedure determined to return rows.
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteProcedure() As Integer
        Return ExecuteProcedure(Nothing, New Object() {})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the Procedure of this DataAccessor in a Transaction. Can only be used
    ''' for "Execute"-Procedures with no OutputParameters. To use OutputParameters or get
    ''' Procedure return values, an instance of DataAccessor must be created for a Procedure
    ''' against which LoadData can be called.
    ''' </summary>
    ''' <returns>The Procedure's return value.</returns>
    ''' Thrown if the method is called on a DAL that has no Procedure specified or a
    ''' Procedure determined to return rows.
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteProcedure(ByVal transaction As IDbTransaction) As Integer
        Return ExecuteProcedure(transaction, New Object() {})
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the Procedure of this DataAccessor without a Transaction. Can only be used
    ''' for "Execute"-Procedures with no OutputParameters. To use OutputParameters or get
    ''' Procedure return values, an instance of DataAccessor must be created for a Procedure
    ''' against which LoadData can be called.
    ''' </summary>
    ''' <param name="parameters">The values to pass as parameters, matching the ones specified
    ''' with CreateProcedure.InputParameters.</param>
    ''' <returns>The Procedure's return value.</returns>
    ''' Thrown if the method is called on a DAL that has no Procedure specified or a
    ''' Procedure determined to return rows.
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteProcedure(ByVal ParamArray parameters() As Object) As Integer
        Return ExecuteProcedure(Nothing, parameters)
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Executes the Procedure of this DataAccessor in a Transaction. Can only be used
    ''' for "Execute"-Procedures with no OutputParameters. To use OutputParameters or get
    ''' Procedure return values, an instance of DataAccessor must be created for a Procedure
    ''' against which LoadData can be called.
    ''' </summary>
    ''' <param name="transaction">The DbTransaction to use.</param>
    ''' <param name="parameters">The values to pass as parameters, matching the ones specified
    ''' with CreateProcedure.InputParameters.</param>
    ''' <returns>The Procedure's return value.</returns>
    ''' Thrown if the method is called on a DAL that has no Procedure specified or a
    ''' Procedure determined to return rows.
    ''' ---------------------------------------------------------------------------------------------
    Public Function ExecuteProcedure(ByVal transaction As IDbTransaction, ByVal ParamArray parameters() As Object) As Integer
        transaction = GetTransactionToUse(transaction)

        ' Create configured connection.
        Const errorMessage As String = "ExecuteProcedure kann nur für einen DataAccessor mit einer Prozedur verwendet werden."
        Dim connection As IDbConnection = Nothing
        ' These checks run before any connection is created. A procedure that returns rows
        ' goes through LoadData or ExecuteReader.
        If Me.Procedure Is Nothing Then _
         Throw New InvalidOperationException(errorMessage)
        If Me.Procedure.ReturnsRows Then Throw New InvalidOperationException( _
         "Für eine Prozedur, die Daten liefert, muss LoadData oder ExecuteReader verwendet werden.")
        If transaction Is Nothing Then
            connection = Me.DbFactory.CreateConnection
            ConfigureAdapter(connection, Nothing)
            ' ExecuteNonQuery needs an open connection, so it is opened here, unlike in
            ' LoadDataInternal.
            connection.Open()
        Else
            ConfigureAdapter(transaction.Connection, transaction)
        End If

        Dim result As Integer
        Try

            ' Create configured command.
            Dim command As IDbCommand = myAdapter.SelectCommand

            ' Parameter setzen.
            Dim i As Integer
            For i = 0 To parameters.Length - 1
                ' Nothing is replaced by DBNull.Value, the value ADO.NET sends as SQL NULL.
                ' The replacement also shows in the caller's array.
                If parameters(i) Is Nothing Then parameters(i) = DBNull.Value
                CType(command.Parameters(i), IDbDataParameter).Value = parameters(i)
            Next
            result = command.ExecuteNonQuery

            ' Read the ParameterValues.
            For i = 0 To parameters.Length - 1
                Dim parameter As IDbDataParameter = _
                 CType(command.Parameters(i), IDbDataParameter)
                ' Output values come back through the parameters array.
                If parameter.Direction <> ParameterDirection.Input Then parameters(i) = parameter.Value
                parameter = Nothing
            Next

            command = Nothing
        Finally
            ' Commands are unbound in every case, so the adapter does not keep a closed
            ' connection or a finished transaction.
            ConfigureAdapter(Nothing, Nothing)
            ' Only a connection opened here is closed. The connection of a passed or default
            ' transaction stays open.
            If connection IsNot Nothing Then connection.Close()
        End Try
        Return result
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Announces the pending changes to the enabled row-based Business Rules before the
    ''' transaction is started.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub AnnounceSavingBeforeTransaction()
        If Me.RowBasedBusinessRulesEnabled And Me.View IsNot Nothing Then
            ' GetChanges returns Nothing when nothing changed, and then no rule is told. Rules
            ' receive this copy, not myData.
            Dim changedRows As DataSet = myData.GetChanges
            If changedRows IsNot Nothing Then
                Dim cache As New ReadOnlyRowCache(Me.DbFactory)
                Dim viewTable As ViewTable = Me.View.FirstViewTable

                Dim rowBasedBusinessRule As RowBasedBusinessRuleBase
                For Each rowBasedBusinessRule In viewTable.Table.RowBasedBusinessRules
                    If rowBasedBusinessRule.Enabled Then
                        Dim args As New RowBasedBusinessRuleBase.InterceptionArgs(Me, viewTable.Table, changedRows, cache)
                        rowBasedBusinessRule.AnnounceInterceptionBeforeTransaction(args)
                    End If
                Next

                viewTable = Nothing
            End If
        End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Announces the pending changes to the enabled row-based Business Rules within the
    ''' given transaction.
    ''' </summary>
    ''' <param name="transaction">The transaction in which the Business Rules operate.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub AnnounceSaving(ByVal transaction As IDbTransaction)
        If Me.RowBasedBusinessRulesEnabled And Me.View IsNot Nothing Then
            Dim changedRows As DataSet = myData.GetChanges
            If changedRows IsNot Nothing Then
                Dim cache As New ReadOnlyRowCache(Me.DbFactory, GetTransactionToUse(transaction))
                Dim viewTable As ViewTable = Me.View.FirstViewTable

                Dim rowBasedBusinessRule As RowBasedBusinessRuleBase
                For Each rowBasedBusinessRule In viewTable.Table.RowBasedBusinessRules
                    If rowBasedBusinessRule.Enabled Then
                        Dim args As New RowBasedBusinessRuleBase.InterceptionArgs(Me, viewTable.Table, changedRows, cache)
                        rowBasedBusinessRule.AnnounceInterception(args)
                    End If
                Next

                viewTable = Nothing
            End If
        End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Lets the enabled row-based Business Rules finish their work within the given transaction.
    ''' </summary>
    ''' <param name="transaction">The transaction in which the Business Rules operate.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub FinishSaving(ByVal transaction As IDbTransaction)
        ' Unlike AnnounceSaving, the rules are called even when nothing changed, and they
        ' receive myData itself rather than a copy of the changes.
        If Me.RowBasedBusinessRulesEnabled And Me.View IsNot Nothing Then
            Dim cache As New ReadOnlyRowCache(Me.DbFactory, GetTransactionToUse(transaction))
            Dim viewTable As ViewTable = Me.View.FirstViewTable

            Dim rowBasedBusinessRule As RowBasedBusinessRuleBase
            For Each rowBasedBusinessRule In viewTable.Table.RowBasedBusinessRules
                If rowBasedBusinessRule.Enabled Then
                    Dim args As New RowBasedBusinessRuleBase.InterceptionArgs( _
                     Me, viewTable.Table, myData, cache)
                    rowBasedBusinessRule.FinishInterception(args)
                End If
            Next

            viewTable = Nothing
        End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Lets the enabled row-based Business Rules finish their work after the transaction has
    ''' ended, passing the exception that occurred, if any.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub FinishSavingAfterTransaction(ByVal exception As Exception)
        ' exception may be Nothing and is passed to the rules unchanged, together with a cache
        ' built without a transaction.
        If Me.RowBasedBusinessRulesEnabled And Me.View IsNot Nothing Then
            Dim cache As New ReadOnlyRowCache(Me.DbFactory)
            Dim viewTable As ViewTable = Me.View.FirstViewTable

            Dim rowBasedBusinessRule As RowBasedBusinessRuleBase
            For Each rowBasedBusinessRule In viewTable.Table.RowBasedBusinessRules
                If rowBasedBusinessRule.Enabled Then
                    Dim args As New RowBasedBusinessRuleBase.InterceptionAfterTransactionArgs( _
                     Me, viewTable.Table, myData, cache, exception)
                    rowBasedBusinessRule.FinishInterceptionAfterTransaction(args)
                End If
            Next

            viewTable = Nothing
        End If
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the data stored in the DataSet in the underlying Database. An IDbTransaction is
    ''' started for the Update. If this method is invoked in a Rollback situation, use the overload
    ''' SaveData(transaction) insteand and handle the Transaction yourself.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveData()
        SaveData(Nothing, DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified, False)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the data stored in the DataSet in the underlying Database. An IDbTransaction is
    ''' started for the Update. If this method is invoked in a Rollback situation, use the overload
    ''' SaveData(transaction) instead and handle the Transaction yourself.
    ''' </summary>
    ''' <param name="autoMergeOrForget">Specifies whether changes to the data should be automatically
    ''' merged after a successful save or thrown away after a cancelled save.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveData(ByVal autoMergeOrForget As Boolean)
        SaveData(Nothing, DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified, autoMergeOrForget)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the data stored in the DataSet in the underlying Database.
    ''' </summary>
    ''' <param name="transaction">The transaction to use. Can be <c>Nothing</c> to create a new 
    ''' Transaction.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveData(ByVal transaction As IDbTransaction)
        SaveData(transaction, DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified, False)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the data stored in the DataSet in the underlying Database, according
    ''' to the value of the autoMergeOrForget parameter. If autoMergeOrForget is False, you must 
    '''manually inspect the value of <see cref="SaveSuccessful"/> or
    ''' <see cref="SaveRolledBack"/> and handle Transaction and DataSet yourself.
    ''' </summary>
    ''' <param name="transaction">The transaction to use. Can be <c>Nothing</c> to create a new 
    ''' Transaction.</param>
    ''' <param name="autoMergeOrForget">Specifies whether changes to the data should be automatically
    ''' merged after a successful save or thrown away after a cancelled save.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveData(ByVal transaction As IDbTransaction, ByVal autoMergeOrForget As Boolean)
        SaveData(transaction, DataRowState.Added Or DataRowState.Deleted Or DataRowState.Modified, autoMergeOrForget)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the data stored in the DataSet in the underlying Database. If this method is 
    ''' invoked in a Rollback situation, use the overload SaveData(transaction) insteand and 
    ''' handle the Transaction yourself. Runs the changed data through the validation to check
    ''' if all required information is given.
    ''' </summary>
    ''' <param name="transaction">The Transaction instance which to join. If <c>Nothing</c> new
    ''' transaction is created.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveData(ByVal transaction As IDbTransaction, ByVal rowStates As DataRowState)
        SaveData(transaction, rowStates, False)
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Updates the data stored in the DataSet in the underlying Database, according
    ''' to the value of the autoMergeOrForget parameter. If autoMergeOrForget is False, you must 
    ''' manually inspect the value of <see cref="SaveSuccessful"/> or
    ''' <see cref="SaveRolledBack"/> and handle Transaction and DataSet yourself.
    ''' </summary>
    ''' <param name="transaction">The transaction to use. Can be <c>Nothing</c> to create a new 
    ''' Transaction.</param>
    ''' <param name="rowStates">A bitwise combination of <see cref="DataRowState"/> values
    ''' specifying the Rows to update.</param>
    ''' <param name="autoMergeOrForget">Specifies whether changes should be automatically
    ''' merged after a successful save or or rolled back after a cancelled save.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub SaveData(ByVal transaction As IDbTransaction, ByVal rowStates As DataRowState, ByVal autoMergeOrForget As Boolean)
        ' With no transaction passed and DefaultTransaction set, the save joins that
        ' transaction and so never commits or rolls back itself.
        transaction = GetTransactionToUse(transaction)

        Dim rows As DataSet
        Dim connection As IDbConnection = Nothing
        Dim t As IDbTransaction = Nothing
        ' Both flags are reset first. An exception anywhere below leaves them False, unless
        ' the rollback path sets SaveRolledBack.
        mySaveSuccessful = False
        mySaveRolledBack = False
        ' Cleared on every call, so the set reflects only the rules run during this save.
        Me.TablesModifiedByBusinessRules.Clear()

        ' Pre-Check if all rows to be saved contain valid data. This is necessary because in some
        ' special situations when running business rules, a row may become invalid.
        Dim row As DataRow
        ' Only rows of the first table are pre-checked, and only Added or Modified ones;
        ' deleted rows are not validated. Any result other than OK throws before a connection
        ' is opened, leaving SaveSuccessful and SaveRolledBack both False and nothing queued.
        ' includeWarnings is False, so only Abort validators take part.
        For Each row In myData.Tables(0).Rows
            If (row.RowState = DataRowState.Added OrElse row.RowState = DataRowState.Modified) _
             AndAlso CheckRowDataIsValid(row, False, transaction) <> DataCheckResult.OK Then _
             Throw New InvalidOperationException(row.RowError)
        Next

        Dim enforceConstraints As Boolean = myData.EnforceConstraints
        Try
            ' Constraints are off while the changed rows are copied, so building the copy is
            ' not stopped by constraint checks. The old setting is restored in Finally; if it
            ' was already False, for example after SetPrimaryKey switched it off for an import
            ' key, it stays False. Switching it back on validates the whole DataSet and can
            ' throw a ConstraintException.
            myData.EnforceConstraints = False
            rows = myData.GetChanges(rowStates)
        Finally
            If enforceConstraints Then myData.EnforceConstraints = True
        End Try

        ' GetChanges returns Nothing when no row matches rowStates. That counts as a
        ' successful save: no connection, no rules, no queued copy and no cache flush.
        If rows Is Nothing Then
            mySaveSuccessful = True
        Else

            ' Add "changed" DataSet to the list of all changed DataSets.
            myChangedDataSets.Add(rows)

            ' The copy was queued above, before any database work. If the save fails, it stays
            ' queued unless this call owns the transaction and autoMergeOrForget is True. A
            ' retry then queues a second copy, and the next merge applies both.
            Try

                ' Neuen Transaction anlegen.
                If transaction Is Nothing Then
                    connection = Me.DbFactory.CreateConnection
                    connection.Open()
                    t = connection.BeginTransaction
                Else
                    t = transaction
                End If

                ' Callback an alle RowBasedBusinessRules melden.
                Dim cache As ReadOnlyRowCache = Nothing
                ' Rules see the copy in rows, not myData, so whatever they change reaches
                ' myData only through the later merge. InterceptAfterSave below reuses the
                ' same cache.
                If Me.RowBasedBusinessRulesEnabled And Me.View IsNot Nothing Then
                    cache = New ReadOnlyRowCache(Me.DbFactory, t)
                    Dim viewTable As ViewTable = Me.View.ViewParts(0).ViewTables(0)

                    Dim rowBasedBusinessRule As RowBasedBusinessRuleBase
                    For Each rowBasedBusinessRule In viewTable.Table.RowBasedBusinessRules
                        If rowBasedBusinessRule.Enabled Then
                            Dim args As New RowBasedBusinessRuleBase.InterceptionArgs(Me, viewTable.Table, rows, cache)
                            rowBasedBusinessRule.InterceptBeforeSave(args)
                        End If
                    Next

                    viewTable = Nothing
                End If

                ' Daten speichern.
                ConfigureAdapter(t.Connection, t)
                ' Update runs on the copy from GetChanges, not on myData. Rows in myData keep
                ' their Added, Modified or Deleted state until MergeAndAcceptChangesForCommit
                ' runs. With autoMergeOrForget False, the caller must call that method, or
                ' ForgetChangesForRollback, once it knows the outcome.
                myAdapter.Update(rows)

                ' Callback an alle RowBasedBusinessRules melden.
                If Me.RowBasedBusinessRulesEnabled And Me.View IsNot Nothing Then
                    Dim viewTable As ViewTable = Me.View.ViewParts(0).ViewTables(0)

                    Dim rowBasedBusinessRule As RowBasedBusinessRuleBase
                    For Each rowBasedBusinessRule In viewTable.Table.RowBasedBusinessRules
                        If rowBasedBusinessRule.Enabled Then
                            Dim args As New RowBasedBusinessRuleBase.InterceptionArgs(Me, viewTable.Table, rows, cache)
                            rowBasedBusinessRule.InterceptAfterSave(args)
                        End If
                    Next

                    viewTable = Nothing
                End If

                ' Only a transaction created here is committed. A passed or default
                ' transaction stays open. With autoMergeOrForget True, the merge below then
                ' runs before the owner of that transaction commits it.
                If transaction Is Nothing Then
                    t.Commit()
                End If

                ' Change row.state to unchanged.
                If autoMergeOrForget Then
                    MergeAndAcceptChangesForCommit()
                End If

                mySaveSuccessful = True

            Catch
                ' Rollback and the SaveRolledBack flag apply only when this method began the
                ' transaction. With a passed or default transaction, nothing is rolled back
                ' here, SaveRolledBack stays False and the queued copy is kept, so the caller
                ' handles both. t is still Nothing when opening the connection or beginning
                ' the transaction failed.
                If transaction Is Nothing And t IsNot Nothing Then
                    t.Rollback()
                    If autoMergeOrForget Then
                        ForgetChangesForRollback()
                    End If
                    mySaveRolledBack = True
                End If

                Throw

            Finally
                ' Unbinds all commands from the connection and transaction used for this save.
                ConfigureAdapter(Nothing, Nothing)

                If connection IsNot Nothing Then connection.Close()

                ' Runs on success and on failure, so cached reference data for this table is
                ' dropped after every save attempt that had changes. It is skipped for
                ' accessors without myTable, such as procedure accessors.
                If myTable IsNot Nothing Then ReferenceDataCache.Flush(myTable)

            End Try
        End If
    End Sub

    Public Function MergeAndAcceptChangesForCommit() As Boolean
        ' For the case that the save was reexecuted after a rollback, there's no reason 
        ' to attempt to merge the changes again.
        Dim hasChanges As Boolean
        Dim dataSet As DataSet
        For Each dataSet In myChangedDataSets
            hasChanges = True
            ' Merge matches rows by primary key. The queued sets are the copies that went
            ' through Update, so values the database assigned during the save flow back into
            ' myData this way. In a table without a primary key, these rows are appended as
            ' extra rows instead of being matched. SetPrimaryKey supplies the key for the
            ' first table only.
            myData.Merge(dataSet)
        Next
        myChangedDataSets.Clear()

        ' This is performed in all cases (after a save with no updates, Changes cannot be
        ' accepted since no merge is done).
        myData.AcceptChanges()
        ' True only if at least one queued copy was merged. AcceptChanges runs regardless, so
        ' every row in myData ends up Unchanged and deleted rows are removed either way.
        Return hasChanges
    End Function

    ''' <summary>
    ''' Only empties the queue. Rows in myData keep their Added, Modified or Deleted state, so a
    ''' later SaveData sends the same changes again. RejectChanges is not called here.
    ''' </summary>
    Public Sub ForgetChangesForRollback()
        ' For the case that the save was reexecuted after a commit, there's no reason 
        ' to attempt to merge changes after rollback.
        myChangedDataSets.Clear()
    End Sub

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Specifies whether the last SaveData call completed successfully.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property SaveSuccessful() As Boolean
        Get
            Return mySaveSuccessful
        End Get
    End Property

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Specifies whether the transaction of the last SaveData call was rolled back.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property SaveRolledBack() As Boolean
        Get
            Return mySaveRolledBack
        End Get
    End Property

    Private _TablesModifiedByBusinessRules As New ObjectSet(Of Table)()
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Tables can be added to this collection by Business Rules when values are changed due
    ''' to Business Rules. If no Business Rules have been performed or no Tables are changed,
    ''' no Tables are added. The collection is cleared at the beginning of SaveData.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property TablesModifiedByBusinessRules() As ObjectSet(Of Table)
        Get
            Return _TablesModifiedByBusinessRules
        End Get
    End Property

#Region " NewRow "

    ' NewRow1

    Public Function NewRow() As DataRow
        Return NewRow(Me.View.ViewParts(0))
    End Function

    ''' <param name="viewPart">The detail view part to create the new row in.</param>
    Public Function NewRow(ByVal viewPart As ViewPart) As DataRow
        ' Suppression covers the defaults and the values written by field-based rules below,
        ' so any table events they raise trigger neither column checks nor DataChanged. The
        ' Finally block sets the flag back to False in every case.
        mySuppressDataTableEvents = True
        Dim row As DataRow = Nothing
        Try
            ' The row is created but not added. It stays detached until AddRow or AddNewRow,
            ' so Rows.Find cannot see it. The DataTable for the part must already exist.
            row = myData.Tables(viewPart.Name).NewRow

            ' With import by index, ID is not the key and stays empty; otherwise it gets a new
            ' Guid. Every ViewPart table needs an ID column.
            If Me.ImportStyle = DataAccessorImportStyle.ImportByImportIndex Then
                row("ID") = DBNull.Value
            Else
                row("ID") = Guid.NewGuid
            End If

            Dim table As ViewTable
            For Each table In viewPart.ViewTables
                ' Defaultvalue einsetzen lt. Field:
                Dim field As ViewField
                Dim defaultableField As DefaultableField
                For Each field In table.DisplayFields
                    If TypeOf field.Field Is DefaultableField Then
                        defaultableField = CType(field.Field, DefaultableField)
                        If defaultableField.HasDefault Then
                            row(field.Name) = defaultableField.UntypedDefaultValue
                        End If
                        defaultableField = Nothing
                    ElseIf TypeOf field.Field Is FieldTypes.ReferenceField Then

                        ' Defaults lt. Restriction einsetzen:
                        Dim res As ArbitraryRestriction
                        ' The first restriction on the referenced master table that has a
                        ' value is used. Without one, the reference field keeps no default.
                        For Each res In viewPart.Parent.Parent.ArbitraryRestrictions
                            If res.Table Is CType(field.Field, FieldTypes.ReferenceField).MasterTable _
                             AndAlso res.HasValue Then
                                row(field.Name) = res.Value
                                Exit For
                            End If
                        Next

                    End If
                Next
            Next

            ' Rules run for the main table's first ViewTable whichever viewPart was passed,
            ' and focus requests are ignored meanwhile.
            CallFieldBasedBusinessRules(row)

        Finally
            mySuppressDataTableEvents = False
        End Try
        Return row
    End Function

    ' NewRow2
    ''' <param name="viewPart">The detail view part to create the new row in.</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute( _
     "Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
    Public Function NewRow(ByVal viewPart As ViewPart, ByVal detailReferenceField As FieldTypes.ReferenceField, _
     ByVal detailReferenceValue As Guid) As DataRow

        Dim row As DataRow = NewRow(viewPart)
        ' This assignment happens after NewRow has ended suppression. If handlers are
        ' attached, it runs the column check, the field rules and DataChanged for the
        ' reference field.
        If detailReferenceField IsNot Nothing Then row(detailReferenceField.Name) = detailReferenceValue
        Return row

    End Function

    ' AddNewRow
    ''' <param name="viewPart">The detail view part to create the new row in.</param>
    Public Function AddNewRow(ByVal viewPart As ViewPart, ByVal detailReferenceField As FieldTypes.ReferenceField, _
     ByVal detailReferenceValue As Guid) As DataRow

        AddNewRow = NewRow(viewPart, detailReferenceField, detailReferenceValue)
        ' The row goes into the table of the given viewPart, whereas AddRow always uses the
        ' first ViewPart's table.
        myData.Tables(viewPart.Name).Rows.Add(AddNewRow)

        ' Handlers are attached after the row is added, so later edits to this row are
        ' checked.
        AddHandlers()
    End Function


    ' AddNewRow-Convenience

    Public Function AddNewRow() As DataRow
        Return AddRow(NewRow())
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new DataRow in the DataTable contained in the DataSet, filling default values
    ''' and setting the DataRow's key fields.
    ''' </summary>
    ''' <param name="keyFieldValues">The values to place in the key fields. The number of values
    ''' must match the number of primary key columns.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function NewRow(ByVal ParamArray keyFieldValues() As Object) As DataRow
        Dim row As DataRow = NewRow()
        Dim table As DataTable = myData.Tables(Me.View.ViewParts(0).Name)
        ' A key with two columns needs exactly two values, and a table without a key accepts
        ' only an empty list. The default row, with its field rules already run, is created
        ' before this check and is discarded on a mismatch. Those rules never saw these key
        ' values.
        If table.PrimaryKey.Length = keyFieldValues.Length Then
            Dim i As Integer
            For i = 0 To table.PrimaryKey.Length - 1
                ' Key values overwrite the generated ID and any defaults. These assignments
                ' are not suppressed.
                row(table.PrimaryKey(i)) = keyFieldValues(i)
            Next
            Return row
        Else
            Throw New ArgumentException(String.Format( _
              "Es müssen genau {0} Werte für den Schlüssel übergeben werden.", _
               table.PrimaryKey.Length), "keyFieldValues")
        End If
    End Function

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a new DataRow in the DataTable contained in the DataSet, filling default values
    ''' and setting the DataRow's key fields and adds it to the DataSet.
    ''' This method is equivalent to AddRow(NewRow(keyFieldValues)).
    ''' </summary>
    ''' <param name="keyFieldValues">The values to place in the key fields.</param>
    ''' ---------------------------------------------------------------------------------------------
    Public Function AddNewRow(ByVal ParamArray keyFieldValues() As Object) As DataRow
        Return AddRow(NewRow(keyFieldValues))
    End Function

    ' AddRow
    Public Function AddRow(ByVal row As DataRow) As DataRow
        ' Always adds to the first ViewPart's table. A row created for another table makes
        ' Rows.Add throw.
        myData.Tables(Me.View.ViewParts(0).Name).Rows.Add(row)
        AddHandlers()
        Return row
    End Function

#End Region

#Region " CheckRowDataIsValid "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Checks if the row is valid according to the current Validation Info.
    ''' - The column values are checked against the field definitions.
    ''' - All Row Validators of the View's main table are invoked and their result is processed.
    ''' </summary>
    ''' <returns>A <see cref="DataCheckResult"/> value: OK if the row has no errors, otherwise
    ''' the result determined by the field checks and the Row Validators.</returns>
    ''' ---------------------------------------------------------------------------------------------
    Public Function CheckRowDataIsValid(ByVal row As DataRow, ByVal includeWarnings As Boolean, ByVal transaction As IDbTransaction) As DataCheckResult

        transaction = GetTransactionToUse(transaction)

        Dim field As Field = Nothing

        ' The ViewPart is looked up by the row's table name, and only the part's first
        ' ViewTable is checked.
        Dim viewPart As ViewPart = Me.View.ViewParts(row.Table.TableName)
        Dim errorList As New System.Collections.Specialized.StringCollection
        ' Old errors are cleared first, so the result depends only on this check.
        row.ClearErrors()
        Dim focusField As Field = Nothing
        ' Starts as Warning. This value is returned when the row ends with errors but none of
        ' them came from a field check or an Abort validator. That happens when a warning
        ' validator reported a message and its handler did not set ContinueAfterWarning.
        Dim result As DataCheckResult = DataCheckResult.Warning

        ' FieldValueChecks
        Dim viewField As ViewField
        For Each viewField In viewPart.ViewTables(0).DisplayFields
            ' Only user fields are checked. The event is raised for each of them, with an
            ' empty message when the value is OK, so the UI can clear earlier marks.
            If viewField.IsUserField Then

                Dim errorMessage As String = viewField.Field.GetValueErrorMessage(row(viewField.Name))

                If errorMessage.Length > 0 Then
                    row.SetColumnError(viewField.Name, errorMessage)
                    errorList.Add(errorMessage)
                    result = DataCheckResult.ErrorInData
                    If focusField Is Nothing Then focusField = viewField.Field
                End If
                OnColumnValueChecked(New ColumnValueCheckedEventArgs( _
                 viewField, False, errorMessage, RowValidatorAction.Abort))
            End If
        Next

        ' RowValidators only if field values are OK (maybe a referenced value comes NULL before).
        '-> If FieldValues are not OK and RowValidator sets (replaces) the field error msg, the user input is lost.
        If RowValidatorsEnabled AndAlso Not row.HasErrors Then
            Dim cache As New ReadOnlyRowCache(Me.DbFactory, transaction)
            Dim rowValidator As RowValidatorBase
            For Each rowValidator In viewPart.ViewTables(0).Table.RowValidators
                ' Warning validators run only with includeWarnings True; SaveData passes
                ' False.
                If rowValidator.Action = RowValidatorAction.Abort Or includeWarnings Then
                    Dim args As New RowValidatorBase.CheckRowArgs( _
                     row, viewPart.ViewTables(0), cache)
                    rowValidator.CheckRow(args)
                    Dim errorMessage As String = args.ErrorMessage
                    field = args.FocusField

                    If errorMessage.Length > 0 Then
                        errorList.Add(errorMessage)
                        If focusField Is Nothing Then focusField = field

                        Dim focusViewField As ViewField = _
                         viewPart.ViewTables(0).DisplayFields.Find(field)
                        ' When the validator's focus field is not displayed, the error is
                        ' placed on the first display field.
                        If focusViewField Is Nothing Then focusViewField = _
                         viewPart.ViewTables(0).DisplayFields(0)

                        Dim cvEventArgs As New ColumnValueCheckedEventArgs( _
                         focusViewField, False, errorMessage, rowValidator.Action)
                        OnColumnValueChecked(cvEventArgs)

                        ' A handler may waive a warning by setting ContinueAfterWarning. Then
                        ' no column error is set and the next validator runs. Abort validators
                        ' cannot be waived, because ContinueAfterWarning refuses True for
                        ' them. The first validator that is not waived ends the loop.
                        If Not cvEventArgs.ContinueAfterWarning Then
                            row.SetColumnError(focusViewField.Name, errorMessage)
                            If rowValidator.Action = RowValidatorAction.Abort Then _
                             result = DataCheckResult.ErrorInData
                            Exit For
                        End If
                    End If
                End If
            Next
        End If

        ' Messages of waived warnings are in errorList too. They appear in RowError only if
        ' some other error was set on the row; otherwise OK is returned and they are dropped.
        If row.HasErrors Then
            If errorList.Count > 1 Then
                Dim rowError As New System.Text.StringBuilder
                ' Example with the two messages A and B: the header line, then "1. A" and "2.
                ' B", each on a new line.
                rowError.Append("Die folgenden Fehler sind aufgetreten:")

                Dim i As Integer = 0
                Dim message As String
                For Each message In errorList
                    rowError.Append(System.Environment.NewLine)
                    If errorList.Count > 1 Then
                        i += 1
                        rowError.Append(i.ToString)
                        rowError.Append(". ")
                    End If
                    rowError.Append(message)
                Next

                row.RowError = rowError.ToString
            ElseIf errorList.Count = 1 Then
                row.RowError = errorList(0)
            End If
            Return result
        Else
            ' Reset RowError, it may have been set due to Field Errors.
            row.RowError = String.Empty
            Return DataCheckResult.OK
        End If
    End Function

#End Region

#End Region

    Public Sub EnableControl(ByVal field As Field, ByVal enabled As Boolean) Implements IUserInterfaceConnector.EnableControl
        Dim view As View = Me.View
        Dim viewPart As ViewPart
        ' The first ViewField that shows the field, in any part, raises the event. If no part
        ' displays it, nothing is raised.
        For Each viewPart In view.ViewParts
            Dim viewTable As ViewTable
            For Each viewTable In viewPart.ViewTables
                Dim viewField As ViewField = viewTable.DisplayFields.Find(field)
                If viewField IsNot Nothing Then
                    OnUIEnableControl(New UIEnableControlEventArgs(viewField, enabled))
                    Exit Sub
                End If
            Next
        Next
    End Sub

    Public Function QueryConfirmation(ByVal message As String, _
     ByVal style As IUserInterfaceConnector.ConfirmationStyle) As Boolean Implements IUserInterfaceConnector.QueryConfirmation
        ' Empty text is rejected here as well as in UIMessageEventArgsBase.
        If String.IsNullOrEmpty(message) Then Throw New ArgumentNullException("message")
        Dim args As New UIQueryConfirmationEventArgs(message, style)
        OnUIQueryConfirmation(args)
        ' False when no handler answered, since UserAnsweredOK starts as False.
        Return args.UserAnsweredOK
    End Function

    Public Function QueryYesNoCancel(ByVal message As String) As YesNoCancelValue Implements IUserInterfaceConnector.QueryYesNoCancel
        If String.IsNullOrEmpty(message) Then Throw New ArgumentNullException("message")
        Dim args As New UIQueryYesNoCancelEventArgs(message)
        OnUIQueryYesNoCancel(args)
        ' Cancel when no handler answered, which is the default in
        ' UIQueryYesNoCancelEventArgs.
        Return args.Answer
    End Function

    Public Sub DisplayMessage(ByVal message As String, ByVal isErrorMessage As Boolean) Implements IUserInterfaceConnector.DisplayMessage
        If String.IsNullOrEmpty(message) Then Throw New ArgumentNullException("message")
        Dim args As New UIDisplayMessageEventArgs(message, isErrorMessage)
        OnUIDisplayMessage(args)
    End Sub

    Public Sub SetFocus(ByVal field As Field) Implements IUserInterfaceConnector.SetFocus
        ' Focus requests are dropped while CallFieldBasedBusinessRules runs.
        If Not myIgnoreSetFocus Then
            Dim view As View = Me.View
            Dim viewPart As ViewPart
            For Each viewPart In view.ViewParts
                Dim viewTable As ViewTable
                For Each viewTable In viewPart.ViewTables
                    Dim viewField As ViewField = viewTable.DisplayFields.Find(field)
                    If viewField IsNot Nothing Then
                        OnUISetFocus(New UISetFocusEventArgs(viewField))
                        Exit Sub
                    End If
                Next
            Next
        End If
    End Sub

#Region " CallFieldBasedBusinessRules "
    ' Manuelle Aufrufe von FieldBasedBusinessRules für alle Fields, für die Values auf DataRow
    ' gesetzt wurden und die nicht durch elektronische Anbindung zustandekamen.

    Public Sub CallFieldBasedBusinessRules(ByVal row As DataRow)
        CallFieldBasedBusinessRules(row, Nothing)
    End Sub


    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Calls all field-based Business Rules that are connected to the fields of the given row.
    ''' </summary>
    ''' <param name="row">The DataRow whose values should be checked by field-based Business Rules.</param>
    ''' <param name="transaction">The transaction to use for a ReadOnlyRowCache, if a ReadOnlyRowCache is needed.</param>
    ''' <seealso cref="FieldBasedBusinessRulesEnabled">FieldBasedBusinessRulesEnabled property</seealso>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub CallFieldBasedBusinessRules(ByVal row As DataRow, ByVal transaction As IDbTransaction)
        transaction = GetTransactionToUse(transaction)
        If Me.FieldBasedBusinessRulesEnabled Then
            ' SetFocus ignores requests while the rules run here, so rules invoked for a whole
            ' row do not move the focus.
            myIgnoreSetFocus = True
            Try
                Dim viewTable As ViewTable = Me.View.ViewParts(0).ViewTables(0)

                Dim cache As New ReadOnlyRowCache(Me.DbFactory, transaction)

                Dim fieldBasedBusinessRule As FieldBasedBusinessRuleBase
                For Each fieldBasedBusinessRule In viewTable.Table.FieldBasedBusinessRules
                    If fieldBasedBusinessRule.Enabled AndAlso fieldBasedBusinessRule.IsApplicable(viewTable) Then
                        ' A rule without a watched field gets Nothing and DBNull.Value instead of
                        ' a field and a value, and cannot write a value back.
                        If fieldBasedBusinessRule.WatchedField Is Nothing Then
                            fieldBasedBusinessRule.Action(New FieldBasedBusinessRuleBase.ActionArgs( _
                             Nothing, DBNull.Value, row, Me, cache))
                        Else
                            Dim args As New FieldBasedBusinessRuleBase.ActionArgs( _
                             fieldBasedBusinessRule.WatchedField, row(fieldBasedBusinessRule.WatchedField.Name), row, Me, cache)
                            fieldBasedBusinessRule.Action(args)
                            ' The write goes through the row. Outside NewRow's suppression, it
                            ' raises the column events and their checks.
                            If args.WasNewValueChanged Then row(fieldBasedBusinessRule.WatchedField.Name) = args.NewValue
                        End If
                    End If
                Next

            Finally
                myIgnoreSetFocus = False
            End Try
        End If
    End Sub

#End Region

#Region " View and CalculatorMatrix for UI "

    Private _View As View
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The <see cref="View"/> the DataAccessor is based on. Can be <c>Nothing</c> when the DataAccessor
    ''' was instanciated based on a Procedure.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property View() As View
        Get
            Return _View
        End Get
    End Property

    Private myTable As Table
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Returns the Table of the first ViewTable of the Main ViewPart.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property Table() As Table
        Get
            Return myTable
        End Get
    End Property

    Private _Procedure As Procedure
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' The <see cref="Procedure"/> the DataAccessor is based on. Can be <c>Nothing</c> when the DataAccessor
    ''' was instanciated based on a View or Table.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property Procedure() As Procedure
        Get
            Return _Procedure
        End Get
    End Property

    Private _FieldBasedBusinessRulesEnabled As Boolean = True
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Usually, field-based Business Rules are invoked each time a field value changes. If this
    ''' property is set to <c>False</c>, they are not invoked. Defaults to <c>True</c>.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Property FieldBasedBusinessRulesEnabled() As Boolean
        Get
            Return _FieldBasedBusinessRulesEnabled
        End Get
        Set(ByVal Value As Boolean)
            _FieldBasedBusinessRulesEnabled = Value
        End Set
    End Property

    Private _RowBasedBusinessRulesEnabled As Boolean = True
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Usually, row-based Business Rules are invoked apon save. If this property is set to 
    ''' <c>False</c>, this action is not performed. Defaults to <c>True</c>.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Property RowBasedBusinessRulesEnabled() As Boolean
        Get
            Return _RowBasedBusinessRulesEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RowBasedBusinessRulesEnabled = Value
        End Set
    End Property

    Private _RowValidatorsEnabled As Boolean = True
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Usually, row validating Business Rules are invoked apon save. If this property is set to 
    ''' <c>False</c>, this action is not performed. Defaults to <c>True</c>.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Property RowValidatorsEnabled() As Boolean
        Get
            Return _RowValidatorsEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RowValidatorsEnabled = Value
        End Set
    End Property

    Private _ImportStyle As DataAccessorImportStyle = DataAccessorImportStyle.NormalInsertUpdate
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Determines whether a DataAccessor is set up for normal data processing, Replica or Import.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property ImportStyle() As DataAccessorImportStyle
        Get
            Return _ImportStyle
        End Get
    End Property

    Private _RuntimeCalculatedValues As New FieldValuePairCollection
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Run-time-calculated values for Read-Only OutputFields of all RuntimeCalculators 
    ''' that have their configured <see cref="IRuntimeCalculator.Invocations"/> invoked.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public ReadOnly Property RuntimeCalculatedValues() As FieldValuePairCollection Implements IUserInterfaceConnector.RuntimeCalculatedValues
        Get
            Return _RuntimeCalculatedValues
        End Get
    End Property

    ''' <summary>
    ''' Defaults to False, unlike the three rule flags, so calculators stay off until enabled.
    ''' </summary>
    Private _RuntimeCalculatorsEnabled As Boolean
    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Specifies, whether Runtime Calculators should be invoked. The property is set to True by the
    ''' Factory if the Runtime Calculators are used, but can be set to False for optimization.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Property RuntimeCalculatorsEnabled() As Boolean
        Get
            Return _RuntimeCalculatorsEnabled
        End Get
        Set(ByVal Value As Boolean)
            _RuntimeCalculatorsEnabled = Value
        End Set
    End Property

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Invokes all  Runtime Calculators for the given call time.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Sub InvokeRuntimeCalculators(ByVal transaction As IDbTransaction, ByVal invocations As RuntimeCalculatorInvocations, ByVal invokingRow As DataRow)
        If RuntimeCalculatorsEnabled Then
            Dim args As New RuntimeCalculatorInvocationArgs( _
             GetTransactionToUse(transaction), Me, invokingRow)
            Dim runtimeCalculator As IRuntimeCalculator
            For Each runtimeCalculator In myTable.RuntimeCalculators
                ' Bitwise test: a calculator runs when its Invocations share at least one flag
                ' with invocations. All calculators receive the same args instance.
                If (runtimeCalculator.Invocations And invocations) <> RuntimeCalculatorInvocations.None Then
                    runtimeCalculator.Invoke(args)
                End If
            Next
        End If
    End Sub

    Public Sub ResetAllRuntimeCalculatedOutputFieldValues()
        Dim field As FieldValuePair
        For Each field In RuntimeCalculatedValues
            field.ResetValue()
        Next
    End Sub

#End Region

#Region " UI Event Args Classes "

    ''' ---------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Provides data for the ColumnValueChecked event.
    ''' </summary>
    ''' ---------------------------------------------------------------------------------------------
    Public Class ColumnValueCheckedEventArgs
        Inherits System.EventArgs

        Private myViewField As ViewField, myValueChanged As Boolean, myErrorMessage As String
        Private myAction As RowValidatorAction
        Private myContinueAfterWarning As Boolean = False

        Public Sub New(ByVal viewField As ViewField, ByVal valueChanged As Boolean, ByVal errorMessage As String, ByVal action As RowValidatorAction)
            If viewField Is Nothing Then Throw New ArgumentNullException("viewField")
            ' Callers pass String.Empty, not Nothing, for a field that is OK.
            If errorMessage Is Nothing Then Throw New ArgumentNullException("errorMessage")
            myViewField = viewField
            myValueChanged = valueChanged
            myErrorMessage = errorMessage
            myAction = action
        End Sub

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' The ViewField object for which the event occurred.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Public ReadOnly Property ViewField() As ViewField
            Get
                Return myViewField
            End Get
        End Property

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Specifies whether the current value was checked after a value change or if another path 
        ''' triggered a check of the value.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Public ReadOnly Property ValueChanged() As Boolean
            Get
                Return myValueChanged
            End Get
        End Property

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' The text of the error message. If this property is set to an empty string (ErrorMesssage = String.Empty), 
        ''' the field is considered OK.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Public ReadOnly Property ErrorMessage() As String
            Get
                Return myErrorMessage
            End Get
        End Property

        Public ReadOnly Property Action() As RowValidatorAction
            Get
                Return myAction
            End Get
        End Property

        ''' <summary>If ContinueAfterWarning is True after return of OnColumnValueChecked,
        ''' errors generated by OnColumnValueChecked are treated as warnings and the application
        ''' should allow the user to continue.</summary>
        Public Property ContinueAfterWarning() As Boolean
            Get
                Return myContinueAfterWarning
            End Get
            Set(ByVal Value As Boolean)
                ' Abort results cannot be waived; only warnings can be continued past.
                If myAction = RowValidatorAction.Abort And Value Then _
                 Throw New InvalidOperationException( _
                  "ContinueAfterWarning kann bei Action = Abort nicht auf True gesetzt werden.")
                myContinueAfterWarning = Value
            End Set
        End Property
    End Class


    ''' <exclude/>
    Public MustInherit Class UIControlEventArgsBase
        Inherits System.EventArgs

        Private myViewField As ViewField

        Protected Sub New(ByVal viewField As ViewField)
            If viewField Is Nothing Then Throw New ArgumentNullException("viewField")
            myViewField = viewField
        End Sub

        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Contains the ViewField specifying the UI control.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Public ReadOnly Property ViewField() As ViewField
            Get
                Return myViewField
            End Get
        End Property
    End Class

    Public Class UISetFocusEventArgs : Inherits UIControlEventArgsBase
        Public Sub New(ByVal viewField As ViewField)
            MyBase.New(viewField)
        End Sub
    End Class

    Public Class UIEnableControlEventArgs : Inherits UIControlEventArgsBase
        Private myEnable As Boolean
        Public Sub New(ByVal viewField As ViewField, ByVal enable As Boolean)
            MyBase.New(viewField)
            myEnable = enable
        End Sub
        ''' ---------------------------------------------------------------------------------------------
        ''' <summary>
        ''' Specifies whether the control should be enabled.
        ''' </summary>
        ''' ---------------------------------------------------------------------------------------------
        Public ReadOnly Property Enable() As Boolean
            Get
                Return myEnable
            End Get
        End Property
    End Class

    ''' <exclude/>
    Public MustInherit Class UIMessageEventArgsBase : Inherits System.EventArgs
        Private myMessage As String
        Protected Sub New(ByVal message As String)
            If String.IsNullOrEmpty(message) Then Throw New ArgumentNullException("message")
            myMessage = message
        End Sub
        ''' <summary>Gets the text of the message.</summary>
        Public ReadOnly Property Message() As String
            Get
                Return myMessage
            End Get
        End Property
    End Class

    Public Class UIDisplayMessageEventArgs : Inherits UIMessageEventArgsBase
        Private myIsErrorMessage As Boolean
        Public Sub New(ByVal message As String, ByVal isErrorMessage As Boolean)
            MyBase.New(message)
            myIsErrorMessage = isErrorMessage
        End Sub
        ''' <summary>Gets a flag that determines if the message is an error message or not.</summary>
        Public ReadOnly Property IsErrorMessage() As Boolean
            Get
                Return myIsErrorMessage
            End Get
        End Property
    End Class

    Public Class UIQueryConfirmationEventArgs : Inherits UIMessageEventArgsBase
        Private myStyle As IUserInterfaceConnector.ConfirmationStyle
        Private myUserAnsweredOK As Boolean
        Public Sub New(ByVal message As String, ByVal style As IUserInterfaceConnector.ConfirmationStyle)
            MyBase.New(message)
            myStyle = style
        End Sub
        ''' <summary>Gets the <see cref="IUserInterfaceConnector.ConfirmationStyle"/>.</summary>
        Public ReadOnly Property Style() As IUserInterfaceConnector.ConfirmationStyle
            Get
                Return myStyle
            End Get
        End Property
        ''' <summary>Allows reading and modifying the responce (OK clicked = True) of the user.</summary>
        Public Property UserAnsweredOK() As Boolean
            Get
                Return myUserAnsweredOK
            End Get
            Set(ByVal Value As Boolean)
                myUserAnsweredOK = Value
            End Set
        End Property
    End Class

    Public Class UIQueryYesNoCancelEventArgs : Inherits UIMessageEventArgsBase
        ''' <summary>
        ''' Cancel is the answer when no handler sets one.
        ''' </summary>
        Private myAnswer As YesNoCancelValue = YesNoCancelValue.Cancel
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        ''' <summary>Allows reading and modifying the response (Yes, No or Cancel) of the user.</summary>
        Public Property Answer() As YesNoCancelValue
            Get
                Return myAnswer
            End Get
            Set(ByVal Value As YesNoCancelValue)
                myAnswer = Value
            End Set
        End Property
    End Class

#End Region

#Region " Open Transaction "

    Private _DefaultTransaction As IDbTransaction
    ''' <summary>
    ''' Contains a SQL-Transaction that is used when no transaction is passed to a method.
    ''' </summary>
    Public Property DefaultTransaction() As IDbTransaction
        Get
            Return _DefaultTransaction
        End Get
        Set(ByVal Value As IDbTransaction)
            ' Every method that takes a transaction falls back to this value when passed
            ' Nothing, and the column-changed handler's cache uses it directly. While it is
            ' set, SaveData neither commits nor rolls back.
            _DefaultTransaction = Value
        End Set
    End Property

#End Region

End Class
