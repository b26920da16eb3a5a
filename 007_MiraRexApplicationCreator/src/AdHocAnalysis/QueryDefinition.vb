' Holds an ad-hoc query as a tree of table nodes under a root, turns it into SQL and runs it,
' returning raw rows, a data reader or a formatted table with optional statistics rows. Before any
' SQL is built, FillActualParameters collects runtime parameter values from the tree and raises
' QueryRuntimeParameterValues for those to be asked at run time. A cancelled prompt makes the
' build and load methods return an empty string, Nothing or False. FillCommand normally works on
' an XML-serialized clone, so the sort rewriting it does leaves this instance alone. LoadData,
' ExecuteReader and CancelQueryExecution share a field holding the latest command, so a running
' command can be stopped from outside.
Imports System.Runtime.Serialization
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Data.SqlClient
Imports System.Diagnostics.CodeAnalysis
Imports System.Drawing
Imports System.IO
Imports System.Xml.Serialization
Imports System.Text
Imports MiraRex.Utilities.Logging
Imports MiraRex.Utilities.Mathematics
Imports System.Data.SqlTypes
Imports System.Xml

Namespace AdHocAnalysis

	<Serializable()> _
	Public Class QueryDefinition

		''' <summary>
		''' Raised by FillActualParameters only when at least one collected parameter is marked
		''' QueryAtRuntime. A handler fills the values in the passed collection or sets Cancel,
		''' which makes the caller abandon building or loading.
		''' </summary>
		Public Event QueryRuntimeParameterValues As EventHandler(Of QueryRuntimeParameterValuesEventArgs)
		''' <summary>
		''' Latest command started by LoadData or ExecuteReader. CancelQueryExecution reads and
		''' clears it, and LoadData sets it back to Nothing once filling ends.
		''' </summary>
		Private myRunningDatabaseCommand As IDbCommand
		''' <summary>
		''' Set by CancelQueryExecution and cleared whenever a new command starts. LoadData uses it
		''' to swallow the SqlException a cancelled command raises, and the formatting loop in
		''' LoadFormattedData stops on it.
		''' </summary>
		Private myWasRunningDatabaseCommandCancelled As Boolean
		Protected Sub OnQueryRuntimeParameterValues(ByVal args As QueryRuntimeParameterValuesEventArgs)
			If args Is Nothing Then Throw New ArgumentNullException("args")
			RaiseEvent QueryRuntimeParameterValues(Me, args)
		End Sub

		''' <summary>
		''' Copied into the CommandTimeout of every built command unless CommandTimeoutSeconds is
		''' changed.
		''' </summary>
		Public Const DefaultCommandTimeoutSeconds As Integer = 240

		''' <summary>
		''' Cache flag for FillActualParameters. True means the two collections below are current,
		''' and no prompt is raised again until ResetActualParameters.
		''' </summary>
		<NonSerialized()> _
		Private myAreActualParametersFilled As Boolean

		''' <summary>
		''' All runtime parameter values gathered from the node tree, in collection order. Clone
		''' copies values into its copy by this index.
		''' </summary>
		<NonSerialized()> _
		Private myActualParameterValues As New RuntimeParameterValueCollection(False)

		''' <summary>
		''' The subset of actual values whose definitions are QueryAtRuntime; this is the collection
		''' handed to the QueryRuntimeParameterValues handler.
		''' </summary>
		<NonSerialized()> _
		Private myQueryParameterValues As New RuntimeParameterValueCollection(False)

		''' <summary>
		''' Raw GUIDs of one key column in result row order, with Guid.Empty standing for a null
		''' key.
		''' </summary>
		Public Class KeyCollection
			Inherits System.Collections.ObjectModel.Collection(Of Guid)

		End Class

		''' <summary>
		''' Maps each primary-key or reference column of a formatted result to its raw GUIDs. The
		''' protected constructor lets the Dictionary serialization constructor run on
		''' deserialization.
		''' </summary>
		<Serializable()> Public Class KeyColumnDictionary
			Inherits Dictionary(Of System.Data.DataColumn, KeyCollection)

			Public Sub New()
				MyBase.New()
			End Sub

			Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
				MyBase.New(info, context)
			End Sub

		End Class

		''' <summary>
		''' Result of LoadFormattedData: the display table, the optional raw table, key GUIDs per
		''' key column, and the number of data rows read before the loop stopped.
		''' </summary>
		Public Class FormattedData

			''' <summary>
			''' The checks allow the formatted table to hold more rows than rowCount, because
			''' statistics rows are appended after counting. Example: 10 data rows plus count, sum,
			''' average, minimum and maximum rows give 15 rows with rowCount 10.
			''' </summary>
			Public Sub New(ByVal unformattedData As DataTable, ByVal formattedData As DataTable, ByVal keyColumns As KeyColumnDictionary, ByVal rowCount As Integer, ByVal wasAborted As Boolean)
				If formattedData Is Nothing Then Throw New ArgumentNullException("data")
				If keyColumns Is Nothing Then Throw New ArgumentNullException("keyColumns")
				If rowCount < 0 Then Throw New ArgumentOutOfRangeException("rowCount", "rowCount cannot be negative.")
				If formattedData.Columns.Count < keyColumns.Count Then Throw New ArgumentException("keyColumns cannot have more entries than data has columns.")
				If rowCount > formattedData.Rows.Count Then Throw New ArgumentOutOfRangeException("rowCount", "rowCount cannot be greater than the number of rows in data.")
				Me.UnformattedData = unformattedData
				Me.FormattedData = formattedData
				Me.KeyColumns = keyColumns
				Me.RowCount = rowCount
				Me.WasAborted = wasAborted
			End Sub

			Public ReadOnly Property UnformattedData() As DataTable

			Public ReadOnly Property FormattedData() As DataTable
			Public ReadOnly Property KeyColumns() As KeyColumnDictionary
			Public ReadOnly Property RowCount() As Integer
			''' <summary>
			''' True only when a FormattingProgress handler set Cancel. A database cancel also ends
			''' the loop but leaves this False.
			''' </summary>
			Public ReadOnly Property WasAborted() As Boolean

		End Class

		''' <summary>
		''' Passed to FormattingProgress after each formatted row. RowCount is the number of rows
		''' done so far, and setting Cancel stops the loop before the next row.
		''' </summary>
		Public Class FormattingProgressEventArgs
			Inherits EventArgs

			Public Sub New(ByVal rowCount As Integer)
				If rowCount < 0 Then Throw New ArgumentNullException("rowCount", "rowCount cannot be negative.")
				Me.RowCount = rowCount
			End Sub

			Public ReadOnly Property RowCount() As Integer
			Public Property Cancel() As Boolean
		End Class

		Public Event FormattingProgress As EventHandler(Of FormattingProgressEventArgs)
		Protected Sub OnFormattingProgress(ByVal e As FormattingProgressEventArgs)
			If e Is Nothing Then Throw New ArgumentNullException("e")
			RaiseEvent FormattingProgress(Me, e)
		End Sub

		Public Const DefaultMaxNestingLevel As Integer = 16

		''' <summary>
		''' Top of the node tree. Every build, load and field helper walks from here, and several
		''' public helpers return quietly when it is Nothing.
		''' </summary>
		<NonSerialized()> _
		Private myRoot As RootTableNode

		Private myMaxNestingLevel As Integer = DefaultMaxNestingLevel
		Private myCommandTimeoutSeconds As Integer = DefaultCommandTimeoutSeconds
		Private myAllowAllFields As Boolean
		''' <summary>
		''' AllRows paired with number 0 is the consistent default; the TopClause and
		''' TopClauseNumber setters keep the two aligned.
		''' </summary>
		Private myTopClause As TopClauseStyle = TopClauseStyle.AllRows
		Private myTopClauseNumber As Integer = 0
		Private myCustomPrecedingOrderByExpression As String = String.Empty

		''' <summary>
		''' One collection shared by all queries, created once with the class.
		''' </summary>
		Public Shared ReadOnly Property RuntimeParameterCalculatorFactories() As RuntimeParameterCalculatorFactoryCollection
			Get
				Return myRuntimeParameterCalculatorFactories
			End Get
		End Property

		''' <summary>
		''' Produces a query without a root, so Root must be set before SQL can be built.
		''' </summary>
		Public Sub New()
			Me.New(True)
		End Sub

		' FromSerialized() locks this object, because it switches ClonesShallSupportDynamicFields during the call.
		Private Shared myCloneQueryLockObject As New Object

		''' <summary>
		''' Placeholder image written into every statistics row for bitmap columns. Those columns
		''' are typed as Bitmap and cannot take the text used in the other columns.
		''' </summary>
		Private Shared EmptyBitmap As New Bitmap(1, 1)

		Private Shared myRuntimeParameterCalculatorFactories As New RuntimeParameterCalculatorFactoryCollection(True)

		''' <summary>
		''' Leaves Root as Nothing.
		''' </summary>
		Public Sub New(ByVal supportsDynamicFields As Boolean)
			MyBase.New()
			Me._SupportsDynamicFields = supportsDynamicFields
		End Sub

		''' <summary>
		''' Dynamic fields are switched off for this overload.
		''' </summary>
		Public Sub New(ByVal rootTable As Table)
			Me.New(rootTable, False)
		End Sub

		''' <summary>
		''' Allows initialization with a root table, that doesn't exist yet, as Root.Table can not be changed at runtime.
		''' </summary>
		''' <param name="rootTableName">When the query is executed (serialization or LoadData), the table has to be found
		''' in the database.  If this app's Root.TableNode is built under construction, this is not recommended,
		''' because the database table might not yet be created, even though the entire app might exist later.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal rootTableName As String)
			' Defers the table lookup to RootTableNode, so the table may be created after the
			' query.
			Me.New(rootTableName, False)
		End Sub

		''' <summary>
		''' Runs the parameterless constructor first, which sets SupportsDynamicFields to True, then
		''' overwrites that value with the argument.
		''' </summary>
		Public Sub New(ByVal rootTable As Table, ByVal supportsDynamicFields As Boolean)
			Me.New()
			If rootTable Is Nothing Then Throw New ArgumentNullException("rootTable")
			Me._SupportsDynamicFields = supportsDynamicFields
			Me.myRoot = New RootTableNode(Me, rootTable)
		End Sub

		Public Sub New(ByVal rootTableName As String, ByVal supportsDynamicFields As Boolean)
			Me.New()
			' An empty name is rejected with ArgumentNullException, the same as Nothing.
			If rootTableName Is Nothing OrElse rootTableName.Length = 0 Then Throw New ArgumentNullException("rootTableName")
			Me._SupportsDynamicFields = supportsDynamicFields
			Me.myRoot = New RootTableNode(Me, rootTableName)
		End Sub

		Public ReadOnly Property SupportsDynamicFields() As Boolean
		Public Property MaxNestingLevel() As Integer
			Get
				Return myMaxNestingLevel
			End Get
			Set(ByVal Value As Integer)
				' Zero and negative values are rejected, so 1 is the smallest accepted level.
				If Value < 1 Then Throw New ArgumentOutOfRangeException("MaxNestingLevel", "MaxNestingLevel must be greater than 0.")
				myMaxNestingLevel = Value
			End Set
		End Property

		''' <summary>
		''' Returns the tables that this query's Root property can be set to.
		''' </summary>
		''' <remarks></remarks>
		Public Shared Function GetPossibleRoots(ByVal useImportantPossibleTables As Boolean, ByVal useUnimportantPossibleTables As Boolean) As UniqueReferenceItemsCollection(Of Table)
			' Walks all tables in friendly-name order, so the result keeps that order.
			Dim returnValue As New UniqueReferenceItemsCollection(Of Table)
			For Each candidate As Table In DefaultObjects.ApplicationDescription.Database.TablesInFriendlyNameOrder()
				' System tables and tables where the current user lacks SelectFromAllTables are
				' excluded. The first flag admits tables whose master form is important, and the
				' second admits tables with no master form or an unimportant one. Example: both
				' flags True give every non-system readable table, and both False give an empty
				' collection.
				If Not candidate.IsSystemTable AndAlso _
				((useImportantPossibleTables AndAlso candidate.MasterForm IsNot Nothing AndAlso candidate.MasterForm.IsImportant) OrElse _
				(useUnimportantPossibleTables AndAlso (candidate.MasterForm Is Nothing OrElse Not candidate.MasterForm.IsImportant))) _
				AndAlso candidate.EditView.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables) Then

					returnValue.Add(candidate)
				End If

			Next
			Return returnValue

		End Function

		''' <summary>
		''' The setter does no checks. Nothing is accepted, and AllowAllFields is not re-applied to
		''' the new root.
		''' </summary>
		Public Property Root() As RootTableNode
			Get
				Return myRoot
			End Get
			Set(ByVal value As RootTableNode)
				myRoot = value
			End Set
		End Property

		''' <summary>
		''' XmlIgnore keeps this out of the serialized form, so Clone copies it by hand. Zero is
		''' accepted; in ADO.NET a CommandTimeout of 0 means no time limit.
		''' </summary>
		<XmlIgnore()> _
		Public Property CommandTimeoutSeconds() As Integer
			Get
				Return myCommandTimeoutSeconds
			End Get
			Set(ByVal Value As Integer)
				If Value < 0 Then Throw New ArgumentOutOfRangeException("CommandTimeoutSeconds", Value, "CommandTimeoutSeconds must not be negative.")
				myCommandTimeoutSeconds = Value
			End Set
		End Property

		Public Function ContainsGroupCalculations() As Boolean
			' Delegates to the root, so this fails when Root is Nothing.
			Return myRoot.ContainsGroupCalculations()
		End Function

		Public Function GetSqlStatement(ByVal style As SqlStatementStyles) As String
			' An empty string means the runtime parameter prompt was cancelled. Otherwise a
			' throwaway command is filled only to read its text.
			If Not FillActualParameters() Then Return String.Empty

			Using command As IDbCommand = DefaultObjects.DBFactory.CreateCommand
				FillCommand(command, style)
				Return command.CommandText
			End Using

		End Function

		''' <summary>
		''' Returns VisualBasic code that creates a QueryDefinition and uses
		''' it to iterate over a DataTable containing the results.
		''' </summary>
		''' <returns></returns>
		Public Function GetVBCode() As String
			' Example for a root table named Orders: the text declares queryOrders As New
			' AdHocAnalysis.QueryDefinition("Orders"), adds a With queryOrders.Root block built by
			' the root node, loads resultSetOrders through LoadData(transaction), and ends with an
			' empty For Each over its rows. The table name is pasted into the identifiers
			' unchanged.
			Dim returnValue As New StringBuilder
			Dim tableName As String = myRoot.Table.Name
			returnValue.Append("Dim query")
			returnValue.Append(tableName)
			returnValue.Append(" As New AdHocAnalysis.QueryDefinition(""")
			returnValue.Append(tableName)
			returnValue.Append(""")" & Environment.NewLine)
			returnValue.Append("With query")
			returnValue.Append(tableName)
			returnValue.Append(".Root" & Environment.NewLine)
			returnValue.Append(myRoot.GetVBCodeQueryDefinition)
			returnValue.Append("End With" & Environment.NewLine)
			returnValue.Append("Dim resultSet")
			returnValue.Append(tableName)
			returnValue.Append(" As DataTable = query")
			returnValue.Append(tableName)
			returnValue.Append(".LoadData(transaction)" & Environment.NewLine)
			returnValue.Append("For Each row")
			returnValue.Append(tableName)
			returnValue.Append(" As DataRow In resultSet")
			returnValue.Append(tableName)
			returnValue.Append(".Rows" & Environment.NewLine)
			returnValue.Append("' Insert iteration code here!" & Environment.NewLine)
			returnValue.Append("Next" & Environment.NewLine)
			Return returnValue.ToString()

		End Function

		''' <summary>
		''' Rewrites sorts in place, adding nodes and field infos to the tree it runs on, which is
		''' why FillCommand runs it on a clone unless AllowAllFields is set. It handles each
		''' displayed, sorted reference field whose Field has no Parent. The sort is moved to the
		''' referenced table's primary key under a child reference node, and that node is created as
		''' a left join when it is missing.
		''' </summary>
		Private Sub ReplaceSupplementalReferenceSorts(ByVal node As TableNodeBase)
			For Each info As FieldInfo In node.FieldInfos
				If info.DisplayValue AndAlso info.SortDirection <> FieldInfo.SortDirectionType.None AndAlso info.Field.Parent Is Nothing Then
					Dim referencingField As ReferenceField = TryCast(info.Field, ReferenceField)
					If referencingField IsNot Nothing Then
						' This is a supplemental sorting by a reference.
						' Replace it with a supplemental sorting by the master table's primary key.
						Dim referenceNode As TableNodeBase = node.Nodes(referencingField)
						If referenceNode Is Nothing Then
							Dim newReferenceNode As New ParentReferenceNode(referencingField, node.Table, SupportsDynamicFields)
							newReferenceNode.JoinType = ReferenceNodeJoinType.LeftJoin
							referenceNode = node.Nodes.Add(newReferenceNode)
						End If
						Dim primaryKeyFieldInfo As FieldInfo = referenceNode.FieldInfos(referencingField.MasterTable.PrimaryKeyField)
						If primaryKeyFieldInfo Is Nothing Then
							primaryKeyFieldInfo = referenceNode.FieldInfos.Add(referencingField.MasterTable.PrimaryKeyField)
						End If
						' The key has to be selected to sort on it, but InhibitDisplay keeps it
						' out of the visible result. A key that is already displayed is left as it
						' is.
						If Not primaryKeyFieldInfo.DisplayValue Then
							primaryKeyFieldInfo.DisplayValue = True
							primaryKeyFieldInfo.InhibitDisplay = True
						End If
						Dim reference As ReferenceNodeBase = DirectCast(referenceNode, ReferenceNodeBase)
						' Only inner and left joins deliver rows of the referenced table to sort
						' by. Any other join type raises IllegalSortingException, whose message
						' tells the user to remove the sort or use a fixed or loose join.
						If (reference.JoinType = ReferenceNodeJoinType.InnerJoin) Or (reference.JoinType = ReferenceNodeJoinType.LeftJoin) Then
							primaryKeyFieldInfo.SortDirection = info.SortDirection
						ElseIf info.SortDirection <> FieldInfo.SortDirectionType.None Then
							Throw New IllegalSortingException(String.Format(Globalization.CultureInfo.CurrentCulture, "Sie können nicht nach dem Feld '{0}' der Datei '{1}' sortieren und gleichzeitig nur nach seiner Existenz oder Nichtexistenz filtern. Entfernen Sie die Sortierung oder verwenden Sie für die Datei '{2} ({0})' eine feste oder lose Verknüpfung.", info.Field.FriendlyName, node.Table.FriendlyName, referenceNode.Table.FriendlyName))
						End If
						reference = Nothing
					End If
				End If
			Next
			' Recursion comes after the current node is processed, so reference nodes added just
			' above are visited as well.
			For Each subNode As TableNodeBase In node.Nodes
				ReplaceSupplementalReferenceSorts(subNode)
			Next
		End Sub

		<SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")> _
		Private Sub FillCommandForClone(ByVal runtimeParameterValues As RuntimeParameterValueCollection, ByVal command As IDbCommand, ByVal style As SqlStatementStyles)
			' Changes the tree of the instance it runs on, which is why callers normally pass a
			' clone.
			ReplaceSupplementalReferenceSorts(Root)
			' Takes a snapshot of the query-level options for the builder context;
			' Root.BuildCommandText writes the SQL and parameters through it.
			Dim context As New CommandBuilderContext(runtimeParameterValues, command, SuppressDuplicates, ContainsGroupCalculations(), IgnoreArbitraryRestrictions, TopClause, TopClauseNumber, False, CustomPrecedingOrderByExpression, style)
			Root.BuildCommandText(context)
			command.CommandText = context.GetCommandText
			command.CommandTimeout = myCommandTimeoutSeconds
		End Sub

		Public Sub FillCommand(ByVal command As IDbCommand, ByVal style As SqlStatementStyles)
			' When the prompt is cancelled this Sub throws, whereas the Boolean overloads return
			' False instead.
			If Not FillActualParameters() Then Throw New InvalidOperationException("Actual parameters must be filled first.")
			' Without AllowAllFields, the sort rewrite and the command building act on a clone,
			' leaving this tree untouched. The parameter values passed are this instance's values,
			' not the clone's.
			If Me.AllowAllFields Then
				FillCommandForClone(myActualParameterValues, command, style)
			Else
				Dim clonedQuery As QueryDefinition = Me.Clone()
				clonedQuery.FillCommandForClone(myActualParameterValues, command, style)
			End If
		End Sub

		Public Function FillCommand(ByVal command As IDbCommand) As Boolean
			' Returns False when the runtime parameter prompt is cancelled, and the command is
			' then left unfilled.
			Return Me.FillCommand(command, False)
		End Function

		Public Function FillCommand(ByVal command As IDbCommand, ByVal allowCustomPrecedingOrderByExpression As Boolean) As Boolean
			If FillActualParameters() Then
				FillCommand(command, If(allowCustomPrecedingOrderByExpression, SqlStatementStyles.AllowCustomPrecedingOrderByExpression, SqlStatementStyles.None))
				Return True
			End If
			Return False
		End Function

		<XmlIgnore()> _
		Public ReadOnly Property ActualParameterValues() As RuntimeParameterValueCollection
			Get
				Return myActualParameterValues
			End Get
		End Property

		<XmlIgnore()> _
		Public ReadOnly Property QueryParameterValues() As RuntimeParameterValueCollection
			Get
				Return myQueryParameterValues
			End Get
		End Property

		''' <summary>
		''' Removes all values from ActualParameterValues and QueryParameterValues,
		''' so they are collected again on the next call to FillActualParameters.
		''' </summary>
		Public Sub ResetActualParameters()
			' Clearing the flag as well forces the next FillActualParameters to collect the values
			' again and prompt again.
			myActualParameterValues.Clear()
			myQueryParameterValues.Clear()
			Me.myAreActualParametersFilled = False
		End Sub

		Private Sub ResetFieldDisplayOrder(ByVal node As TableNodeBase)
			For Each info As FieldInfo In node.FieldInfos
				info.DisplayOrder = 0
			Next
			For Each subNode As TableNodeBase In node.Nodes
				ResetFieldDisplayOrder(subNode)
			Next

		End Sub

		''' <summary>
		''' Resets the display order of all fields to 0.
		''' </summary>
		''' <remarks></remarks>
		Public Sub ResetFieldDisplayOrder()
			' When all orders are zero, GetOutputFields falls back to tree order.
			If Root Is Nothing Then
				Return
			End If
			ResetFieldDisplayOrder(Root)
		End Sub

		''' <summary>
		''' Rebuilds the values from the tree, dropping any values set before. Clone calls this on
		''' its copy before writing the values back by index.
		''' </summary>
		Private Sub CollectRuntimeParameters()
			myActualParameterValues.Clear()
			myQueryParameterValues.Clear()
			Root.CollectRuntimeParameters(myActualParameterValues)
		End Sub

		Public Function FillActualParameters() As Boolean
			' Once filled, later calls neither collect again nor prompt.
			If myAreActualParametersFilled Then Return True
			CollectRuntimeParameters()

			myQueryParameterValues.Clear()

			myQueryParameterValues.AddRange(From value As RuntimeParameterValue In myActualParameterValues Where value.RuntimeParameterDefinition.QueryAtRuntime)

			myAreActualParametersFilled = True

			' No prompt is raised when nothing is asked at run time.
			If myQueryParameterValues.Count = 0 Then
				Return True
			End If

			Dim args As New QueryRuntimeParameterValuesEventArgs(myQueryParameterValues)
			OnQueryRuntimeParameterValues(args)
			' A cancel leaves the flag False, so the next call collects and asks again. An
			' accepted prompt keeps the values cached.
			myAreActualParametersFilled = Not args.Cancel
			Return Not args.Cancel
		End Function

		Public Function ExecuteReader(ByVal transaction As IDbTransaction) As IDataReader
			Return ExecuteReader(transaction, False)
		End Function

		''' <summary>
		''' RemoveUnusedItems prunes this query's tree before the command is built.
		''' </summary>
		Public Function ExecuteReader(ByVal transaction As IDbTransaction, ByVal allowCustomPrecedingOrderByExpression As Boolean) As IDataReader
			RemoveUnusedItems()
			If Not FillActualParameters() Then Return Nothing
			Dim command As IDbCommand = DefaultObjects.DBFactory.CreateCommand()
			FillCommand(command, If(allowCustomPrecedingOrderByExpression, SqlStatementStyles.AllowCustomPrecedingOrderByExpression, SqlStatementStyles.None))
			' Without a transaction, a private connection opened here is tied to the reader
			' through CommandBehavior.CloseConnection, so closing the reader closes it. If
			' ExecuteReader throws, the connection and command are disposed here. With a
			' transaction, the connection remains the caller's.
			If transaction Is Nothing Then
				Dim connection As IDbConnection = DefaultObjects.DBFactory.CreateConnection()
				command.Connection = connection
				connection.Open()
				' Recorded so CancelQueryExecution can stop it while rows are being read. Unlike
				' LoadData, this path does not clear the field afterwards.
				myRunningDatabaseCommand = command
				myWasRunningDatabaseCommandCancelled = False
				Try
					Return command.ExecuteReader(CommandBehavior.CloseConnection)
				Catch
					connection.Dispose()
					command.Dispose()
					Throw
				End Try
			Else
				command.Connection = transaction.Connection
				command.Transaction = transaction
				myRunningDatabaseCommand = command
				myWasRunningDatabaseCommandCancelled = False
				Return command.ExecuteReader()
			End If
		End Function


		Private Sub HideBitmapFields(ByVal node As TableNodeBase)
			For Each info As FieldInfo In node.FieldInfos
				' Group calculations on bitmap fields stay displayed, because their values are not
				' images.
				If info.GroupCalculation = FieldInfo.GroupCalculationType.None AndAlso (TypeOf info.Field Is BitmapAttachmentField) Then
					info.DisplayValue = False
				End If
			Next
			For Each subNode As TableNodeBase In node.Nodes
				HideBitmapFields(subNode)
			Next
		End Sub

		''' <summary>
		''' Hides all bitmap fields that are not group calculations.
		''' </summary>
		''' <remarks></remarks>
		Public Sub HideBitmapFields()
			If Root Is Nothing Then
				Return
			End If
			HideBitmapFields(Root)

		End Sub

		Public Function ExecuteReader() As IDataReader
			Return ExecuteReader(Nothing)
		End Function

		<SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
		Public Function LoadData(ByVal transaction As IDbTransaction) As DataTable
			Return LoadData(transaction, False)
		End Function
		<SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
		Public Function LoadData(ByVal transaction As IDbTransaction, ByVal allowCustomPrecedingOrderByExpression As Boolean) As DataTable
			' Prunes the tree, then prompts. A cancelled prompt returns Nothing without touching
			' the database.
			RemoveUnusedItems()
			If FillActualParameters() Then
				Dim returnValue As New DataSet
				Try
					' Stops any command this instance still tracks before starting a new one.
					CancelQueryExecution()
					' The factory builds the adapter from this query, and its SelectCommand
					' becomes the tracked running command.
					Dim adapter As IDbDataAdapter = DefaultObjects.DBFactory.CreateDataAdapter(Me, allowCustomPrecedingOrderByExpression)
					myRunningDatabaseCommand = adapter.SelectCommand
					myWasRunningDatabaseCommandCancelled = False
					If transaction Is Nothing Then
						Using connection As IDbConnection = DefaultObjects.DBFactory.CreateConnection
							connection.Open()
							adapter.SelectCommand.Connection = connection
							Try
								' A SqlException is swallowed only if CancelQueryExecution ran in
								' the meantime. The DataSet then holds whatever had been read,
								' which may be no table at all.
								adapter.Fill(returnValue)
							Catch sqlExc As SqlException When myWasRunningDatabaseCommandCancelled
								' Catch the exception if query execution was cancelled by the user.
							End Try
							myRunningDatabaseCommand = Nothing
						End Using
					Else
						adapter.SelectCommand.Connection = transaction.Connection
						adapter.SelectCommand.Transaction = transaction
						Try
							adapter.Fill(returnValue)
						Catch sqlExc As SqlException When myWasRunningDatabaseCommandCancelled
							' Catch the exception if query execution was cancelled by the user.
						End Try
						myRunningDatabaseCommand = Nothing
					End If
					' After a cancel with no table, Nothing is returned. Otherwise the first
					' result table is returned, and any later ones are ignored.
					If returnValue.Tables.Count = 0 Then Return Nothing
					Return returnValue.Tables(0)
				Catch
					If returnValue IsNot Nothing Then returnValue.Dispose()
					Throw
				End Try
			End If
			Return Nothing
		End Function

		Public Function LoadData() As DataTable
			Return LoadData(Nothing)
		End Function

		''' <summary>
		''' Returns the output fields, ordered by their display order.
		''' </summary>
		''' <remarks></remarks>
		Public Function GetOutputFields() As OutputFieldCollection
			Dim returnValue As OutputFieldCollection
			Dim visibleFieldInfoCollection As OutputFieldCollection
			Dim nonBitmapFieldInfos As OutputFieldCollection


			' Fields come from Root.AppendOutputFields in tree order. Without a root the
			' collection stays empty.
			visibleFieldInfoCollection = New OutputFieldCollection
			If Not Root Is Nothing Then
				Root.AppendOutputFields(visibleFieldInfoCollection)
			End If

			nonBitmapFieldInfos = New OutputFieldCollection
			' Stable sort by DisplayOrder, then by position from AppendOutputFields. Example:
			' orders 0, 2 and 0 for fields A, B and C give A, C, B. Every appended field is kept.
			For Each info As FieldInfo In (From i As FieldInfo In visibleFieldInfoCollection Order By i.DisplayOrder, visibleFieldInfoCollection.IndexOf(i))
				nonBitmapFieldInfos.Add(info)
			Next
			returnValue = nonBitmapFieldInfos

			Return returnValue

		End Function

		''' <summary>
		''' Returns Nothing when no output field is marked for row re-identification.
		''' </summary>
		Public Function GetFirstOutputFieldUsedForRowReIdentification() As FieldInfo
			For Each info As FieldInfo In Me.GetOutputFields()
				If info.UseForRowReIdentification Then Return info
			Next
			Return Nothing
		End Function

		'When set, LoadFormattedData appends statistics rows for the result columns.
		Property IncludeStatistics() As Boolean

		Public Property IgnoreArbitraryRestrictions() As Boolean

		Public Sub SetFriendlyAliasNamesForOutputFields()
			' set AliasName of OutputFields to the FriendlyName of their FieldInfo to be able to better analyze the query result table.
			Dim outputFields As OutputFieldCollection = GetOutputFields()
			' Counts each friendly caption over all output fields; only captions seen more than
			' once are rewritten below.
			Dim friendlyNames As New Dictionary(Of String, Integer)
			For Each info As FieldInfo In outputFields
				Dim friendlyName As String = info.GetFriendlyCaption()
				If friendlyNames.ContainsKey(friendlyName) Then
					friendlyNames(friendlyName) += 1
				Else
					friendlyNames.Add(friendlyName, 1)
				End If
			Next
			For Each info As FieldInfo In outputFields
				Dim caption As String = info.GetFriendlyCaption()
				If friendlyNames(caption) > 1 Then
					' Example: two "Name" fields, one on root table Customers and one reached
					' through reference Contact into Customers. The first becomes "Name
					' (Customers)" and is registered. The second collides, tries "Name (Contact)",
					' finds it free and keeps it. Without a reference it would become "Name
					' (Customers) 2".
					Dim friendlyName As String = caption & " (" & info.Parent.Table.FriendlyName & ")"
					Dim disambiguatingNumber As Integer = 1
					' Each pass tries the reference name, then "parent - reference". The counter
					' is appended only when both are taken or there is no reference, and it keeps
					' rising until a free name is found.
					While friendlyNames.ContainsKey(friendlyName)
						disambiguatingNumber += 1
						Dim reference As ReferenceNodeBase = TryCast(info.Parent, ReferenceNodeBase)
						Dim containsDisambiguatingReference As Boolean
						If reference IsNot Nothing AndAlso reference.Reference IsNot Nothing Then
							friendlyName = caption & " (" & reference.Reference.FriendlyName & ")"
							If friendlyNames.ContainsKey(friendlyName) Then
								If reference.Reference.Parent Is Nothing Then
									containsDisambiguatingReference = True
								Else
									friendlyName = caption & " (" & reference.Reference.Parent.FriendlyName & " - " & reference.Reference.FriendlyName & ")"
									containsDisambiguatingReference = friendlyNames.ContainsKey(friendlyName)
								End If
							Else
								containsDisambiguatingReference = False
							End If
						Else
							containsDisambiguatingReference = True
						End If
						If containsDisambiguatingReference Then
							friendlyName = friendlyName & " " & disambiguatingNumber.ToString(Globalization.CultureInfo.CurrentCulture)
						End If
					End While
					' Registering the chosen name keeps later duplicates from getting the same
					' one.
					friendlyNames.Add(friendlyName, 1)
					caption = friendlyName
				End If
				Dim builder As New StringBuilder
				' Brackets become parentheses and double quotes become single quotes. Any other
				' character rejected by FieldInfo.IsAliasNameCharacterValid becomes an underscore.
				For index As Integer = 0 To caption.Length - 1
					Dim c As Char = caption.Chars(index)
					Select Case c
						Case "["c
							c = "("c
						Case "]"c
							c = ")"c
						Case """"
							c = "'"c
						Case Else
							If Not FieldInfo.IsAliasNameCharacterValid(c) Then
								c = "_"c
							End If
					End Select
					builder.Append(c)
				Next
				caption = builder.ToString()
				' The cut happens after sanitizing, so the alias keeps the first 128 characters.
				If caption.Length > 128 Then caption = caption.Substring(0, 128)
				info.AliasName = caption
			Next
		End Sub

		Public Sub SetMinimalAliasNamesForOutputFields()
			' Set AliasName of OutputFields to "F" + Index to avoid errors in the
			' Sql command due to invalid AliasName.
			Dim index As Integer
			' Example: three output fields in display order get F1, F2 and F3. Hidden fields are
			' numbered too, because GetOutputFields keeps every field.
			For Each info As FieldInfo In GetOutputFields()
				index += 1
				info.AliasName = "F" + index.ToString(Globalization.CultureInfo.InvariantCulture)
			Next
		End Sub

		''' <summary>
		''' Appends summary rows below the data. Column 0 is the Statistik column holding the German
		''' row labels, and output field i writes into column i + columnOffset. Rows are added in
		''' this order: count, sum, average, standard deviation, relative deviation, minimum,
		''' maximum. The count row is always added, and each other row only when some column filled
		''' it.
		''' </summary>
		Private Sub AddStatisticsRows(ByVal formattedData As DataTable, ByVal outputFields As OutputFieldCollection, ByVal columnOffset As Integer, ByVal computedOutputFields() As Field, ByVal counts() As Integer, ByVal doubleStatistics() As OneDimensionalStatisticsCalculator, ByVal dateTimeStatistics() As MinMaxCalculator(Of DateTime))

			Dim countRow As DataRow
			Dim minRow As DataRow
			Dim maxRow As DataRow
			Dim sumRow As DataRow
			Dim averageRow As DataRow
			Dim standardDeviationRow As DataRow
			Dim relativeDeviationRow As DataRow
			Dim needMinMaxRows As Boolean
			Dim needSumAndAverageRows As Boolean
			Dim needSuggestedStandardRow As Boolean
			Dim needRelativeDeviationRow As Boolean
			Dim relativeDeviationFormatting As PercentField

			With formattedData

				countRow = .NewRow
				minRow = .NewRow
				maxRow = .NewRow
				sumRow = .NewRow
				averageRow = .NewRow
				standardDeviationRow = .NewRow
				relativeDeviationRow = .NewRow
			End With
			countRow(0) = "Anzahl"
			minRow(0) = "Minimum"
			maxRow(0) = "Maximum"
			sumRow(0) = "Summe"
			averageRow(0) = "Mittelwert"
			standardDeviationRow(0) = "Standardabweichung"
			relativeDeviationRow(0) = "Streuung"
			' Relative deviation is always shown as a percentage, whatever format the field itself
			' has.
			relativeDeviationFormatting = New PercentField("Percent", True)
			For index As Integer = 0 To outputFields.Count - 1
				Dim rowIndex As Integer = index + columnOffset
				Dim info As FieldInfo = outputFields(index)
				Dim computedField As Field = computedOutputFields(index)
				'See which output fields have count, numeric or datetime statistic info collected
				If info.GroupCalculation = FieldInfo.GroupCalculationType.None AndAlso (TypeOf info.Field Is BitmapAttachmentField) Then
					' no statistics for bitmaps
					countRow(rowIndex) = EmptyBitmap
					minRow(rowIndex) = EmptyBitmap
					maxRow(rowIndex) = EmptyBitmap
					sumRow(rowIndex) = EmptyBitmap
					averageRow(rowIndex) = EmptyBitmap
					standardDeviationRow(rowIndex) = EmptyBitmap
					relativeDeviationRow(rowIndex) = EmptyBitmap
				Else
					'the count column is always applicable and formats uniformly
					countRow(rowIndex) = counts(index).ToString("N0")
					' LoadFormattedData creates at most one of the two calculators per column. A
					' column with neither gets only a count.
					Dim doubleStatistic As OneDimensionalStatisticsCalculator = doubleStatistics(index)
					Dim dateTimeStatistic As MinMaxCalculator(Of DateTime) = dateTimeStatistics(index)
					If doubleStatistic IsNot Nothing Then
						' Example: values 2 and 4 give count 2, min 2, max 4, sum 6 and average 3,
						' each formatted with the field's own format. The standard deviation needs
						' at least two values.
						If doubleStatistic.Count > 0 Then
							minRow(rowIndex) = computedField.FormatValue(doubleStatistic.MinX)
							maxRow(rowIndex) = computedField.FormatValue(doubleStatistic.MaxX)
							needMinMaxRows = True
							sumRow(rowIndex) = computedField.FormatValue(doubleStatistic.SumX)
							averageRow(rowIndex) = computedField.FormatValue(doubleStatistic.Average)
							needSumAndAverageRows = True
						End If
						If doubleStatistic.Count > 1 Then
							standardDeviationRow(rowIndex) = computedField.FormatValue(doubleStatistic.StandardDeviation)
							needSuggestedStandardRow = True
							' Left blank when the average is exactly 0.
							If doubleStatistic.Average <> 0.0R Then
								relativeDeviationRow(rowIndex) = relativeDeviationFormatting.FormatValue(doubleStatistic.RelativeDeviation)
								needRelativeDeviationRow = True
							End If
						End If
					Else
						If dateTimeStatistic IsNot Nothing Then
							'Min Max Only
							If dateTimeStatistic.Count > 0 Then
								minRow(rowIndex) = computedField.FormatValue(dateTimeStatistic.MinX)
								maxRow(rowIndex) = computedField.FormatValue(dateTimeStatistic.MaxX)
								needMinMaxRows = True
							End If
						End If
					End If
				End If
			Next
			With formattedData.Rows
				.Add(countRow)
				If needMinMaxRows Then
					' Because of the nesting, sum, average and deviation rows appear only together
					' with the min and max rows. Numeric columns always set those rows at the same
					' time.
					If needSumAndAverageRows Then
						.Add(sumRow)
						.Add(averageRow)
						If needSuggestedStandardRow Then
							.Add(standardDeviationRow)
							If needRelativeDeviationRow Then
								.Add(relativeDeviationRow)
							End If
						End If
					End If
					.Add(minRow)
					.Add(maxRow)
				End If
			End With

		End Sub

		<SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
		Public Function LoadFormattedData(ByVal transaction As IDbTransaction, ByVal keepUnformattedData As Boolean) As FormattedData
			Return LoadFormattedData(transaction, keepUnformattedData, False, 0)
		End Function

		<SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
		Public Function LoadFormattedData(ByVal transaction As IDbTransaction, ByVal keepUnformattedData As Boolean, ByVal allowCustomPrecedingOrderByExpression As Boolean) As FormattedData
			Return LoadFormattedData(transaction, keepUnformattedData, allowCustomPrecedingOrderByExpression, 0)
		End Function

		<SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
		Public Function LoadFormattedData(ByVal transaction As IDbTransaction, ByVal keepUnformattedData As Boolean, ByVal allowCustomPrecedingOrderByExpression As Boolean, ByVal maxBitmapHeightInPixel As Integer) As FormattedData
			If maxBitmapHeightInPixel < 0 Then
				Throw New ArgumentOutOfRangeException("maxBitmapHeightInPixel")
			End If
			' Prompting happens up front. LoadData or ExecuteReader below then find the flag set
			' and do not ask again.
			If FillActualParameters() Then
				Dim rawData As DataTable = Nothing
				Dim keyColumns As New KeyColumnDictionary
				Dim bitmapBorder As Integer = 0
				' Disposed on failure; on success it is returned inside FormattedData.
				Dim returnValue As DataTable = New DataTable
				Try
					Dim outputFields As OutputFieldCollection = GetOutputFields()
					' The computed field definitions supply the formatting for each column,
					' index-aligned with outputFields.
					Dim computedOutputFields(outputFields.Count - 1) As Field
					For index As Integer = 0 To outputFields.Count - 1
						computedOutputFields(index) = outputFields(index).GetComputedFieldDefinition()
					Next
					Dim doubleStatistics(outputFields.Count - 1) As OneDimensionalStatisticsCalculator
					Dim dateTimeStatistics(outputFields.Count - 1) As MinMaxCalculator(Of DateTime)
					Dim counts(outputFields.Count - 1) As Integer
					Dim rowIndexProgress As Integer = 0

					' Counts and statistically capable fields get the double calculator, and
					' min/max-only DateTime fields get the date calculator. The extra leading
					' Statistik column shifts every data column by one through bitmapBorder.
					If Me.IncludeStatistics Then
						For index As Integer = 0 To computedOutputFields.Length - 1
							Dim info As FieldInfo = outputFields(index)
							If info.GroupCalculation = FieldInfo.GroupCalculationType.Count OrElse info.SupportsStatisticalComputations Then
								doubleStatistics(index) = New OneDimensionalStatisticsCalculator
							ElseIf info.SupportsMinMaxComputations Then
								If TypeOf info.Field Is DateTimeField Then
									dateTimeStatistics(index) = New MinMaxCalculator(Of DateTime)
								End If
							End If
						Next
						returnValue.Columns.Add("Statistik")
						bitmapBorder = 1
					End If
					Dim columnCaptionCounts As New Dictionary(Of String, Integer)

					' Only visible fields count toward duplicates, but every field with a
					' duplicated caption gets the table suffix. Example: visible "Name" fields in
					' Customers and Suppliers become "Name (Customers)" and "Name (Suppliers)".
					For Each info As FieldInfo In outputFields
						If info.Visible Then
							Dim caption As String = info.GetFriendlyCaption()
							If columnCaptionCounts.ContainsKey(caption) Then
								columnCaptionCounts(caption) += 1
							Else
								columnCaptionCounts.Add(caption, 1)
							End If
						End If
					Next

					For Each info As FieldInfo In outputFields
						Dim caption As String = info.GetFriendlyCaption()
						If columnCaptionCounts.ContainsKey(caption) AndAlso columnCaptionCounts(caption) > 1 Then
							caption += " (" & info.Parent.Table.FriendlyName & ")"
						End If
						' Columns are named by alias, so aliases must be unique among output
						' fields, or DataTable.Columns.Add throws.
						Dim column As DataColumn = returnValue.Columns.Add(info.AliasName)
						column.Caption = caption
						' Non-aggregated primary key and reference columns are key columns. Their
						' cells show descriptions, while keyColumns keeps the raw GUIDs.
						If info.GroupCalculation = FieldInfo.GroupCalculationType.None AndAlso (TypeOf info.Field Is PrimaryKeyField OrElse TypeOf info.Field Is ReferenceField) Then
							keyColumns.Add(column, New KeyCollection)
						ElseIf info.GroupCalculation = FieldInfo.GroupCalculationType.None AndAlso TypeOf info.Field Is BitmapAttachmentField Then
							column.DataType = GetType(Bitmap)
						End If
					Next
					Dim reader As IDataReader = Nothing
					Dim stepper As IDataRowStepper
					' keepUnformattedData reads everything into a DataTable first, which is kept
					' in FormattedData. Otherwise rows stream from a reader that is disposed in
					' the Finally below. Nothing from either source means the prompt was
					' cancelled.
					If keepUnformattedData Then
						rawData = LoadData(transaction, allowCustomPrecedingOrderByExpression)
						If rawData Is Nothing Then Return Nothing
						stepper = New DataTableStepper(rawData)
					Else
						reader = ExecuteReader(transaction, allowCustomPrecedingOrderByExpression)
						If reader Is Nothing Then Return Nothing
						stepper = New DataReaderStepper(reader)
					End If
					Dim args As New FormattingProgressEventArgs(0)
					Try
						' The loop stops on a handler's Cancel, on CancelQueryExecution, or at the
						' end of the data. The source column index equals the output field index,
						' so the result columns must come in GetOutputFields order.
						While Not args.Cancel AndAlso Not myWasRunningDatabaseCommandCancelled AndAlso stepper.Read()
							rowIndexProgress += 1
							Dim row As DataRow = returnValue.NewRow
							For columnIndex As Integer = 0 To outputFields.Count - 1
								Dim rawValue As Object = stepper.GetValue(columnIndex)

								Dim formattedValue As Object
								Dim info As FieldInfo = outputFields(columnIndex)
								Dim column As DataColumn
								' Fields that are not displayed or not visible get an empty string
								' and add nothing to counts or statistics.
								If info.DisplayValue AndAlso info.Visible Then
									If Not Convert.IsDBNull(rawValue) Then
										counts(columnIndex) += 1
										If doubleStatistics(columnIndex) IsNot Nothing Then
											' CDbl lets counts and all numeric types feed one
											' calculator, while DateTime values are cast directly.
											doubleStatistics(columnIndex).Accept(CDbl(rawValue))
										ElseIf dateTimeStatistics(columnIndex) IsNot Nothing Then
											dateTimeStatistics(columnIndex).Accept(DirectCast(rawValue, DateTime))
										End If
									End If
									formattedValue = Nothing
									Dim computedField As Field = computedOutputFields(columnIndex)
									Dim isBitmapField As Boolean = TypeOf computedField Is BitmapAttachmentField
									If Not Convert.IsDBNull(rawValue) Then

										' Keys are replaced by the description of the referenced
										' row. This means one lookup per cell, run in the given
										' transaction.
										If TypeOf computedField Is PrimaryKeyField Then
											formattedValue = computedField.Parent.RowDescription(transaction, CType(rawValue, Guid), IgnoreArbitraryRestrictions)

										ElseIf TypeOf computedField Is ReferenceField Then
											formattedValue = CType(computedField, ReferenceField).MasterTable.RowDescription(transaction, CType(rawValue, Guid), IgnoreArbitraryRestrictions)
										ElseIf isBitmapField AndAlso maxBitmapHeightInPixel > 0 Then
											Dim value As BitmapAttachmentValue = CType(computedField, BitmapAttachmentField).ConvertToRich(CType(rawValue, Byte()))
											If value IsNot Nothing AndAlso Not value.IsNull Then
												value.ScaleBitmap(46340, maxBitmapHeightInPixel)
												formattedValue = value.Content
											End If
										End If
									End If

									' Everything not handled above goes through the field's
									' FormatValue, including nulls of non-bitmap fields.
									If formattedValue Is Nothing AndAlso (Not isBitmapField) Then
										formattedValue = computedField.FormatValue(rawValue)
									End If

								Else
									formattedValue = String.Empty
								End If
								row(columnIndex + bitmapBorder) = formattedValue
								column = returnValue.Columns(columnIndex + bitmapBorder)
								' A null key adds Guid.Empty, so each key list stays aligned with
								' the row positions.
								If keyColumns.ContainsKey(column) Then
									If Convert.IsDBNull(rawValue) Then
										keyColumns(column).Add(Guid.Empty)
									Else
										keyColumns(column).Add(CType(rawValue, Guid))
									End If
								End If
							Next
							returnValue.Rows.Add(row)
							' New arguments are created for each row, so a Cancel set by a handler
							' is read by the While condition on the next pass.
							args = New FormattingProgressEventArgs(rowIndexProgress)
							OnFormattingProgress(args)
						End While
					Finally
						If reader IsNot Nothing Then reader.Dispose()
					End Try

					' Statistics rows come after all data rows, so RowCount does not include them.
					If Me.IncludeStatistics Then
						AddStatisticsRows(returnValue, outputFields, bitmapBorder, computedOutputFields, counts, doubleStatistics, dateTimeStatistics)
					End If

					' WasAborted comes from args.Cancel only.
					Return New FormattedData(rawData, returnValue, keyColumns, rowIndexProgress, args.Cancel)
				Catch
					If returnValue IsNot Nothing Then returnValue.Dispose()
					Throw
				End Try
			End If
			Return Nothing
		End Function

		Public Function LoadFormattedData(ByVal transaction As IDbTransaction) As FormattedData
			Return LoadFormattedData(transaction, False)
		End Function

		Public Function LoadFormattedData(ByVal keepUnformattedData As Boolean) As FormattedData
			Return LoadFormattedData(Nothing, keepUnformattedData)
		End Function

		Public Function LoadFormattedData() As FormattedData
			Return Me.LoadFormattedData(Nothing, False)
		End Function

		''' <summary>
		''' Serializes this query definition to XML.
		''' </summary>
		''' <remarks>This function only performs a local operation, no database calls.</remarks>
		Public Function Serialize() As String
			' Prunes this instance before writing it out, so both Serialize and Clone change the
			' tree they are called on.
			RemoveUnusedItems()
			GetOutputFields()
			Dim returnValue As String
			Using stream As New MemoryStream
				Dim serializer As New XmlSerializer(GetType(QueryDefinition))
				serializer.Serialize(stream, Me)
				Dim encoding As New UTF8Encoding
				' The stream bytes are read back as UTF-8 text.
				returnValue = encoding.GetString(stream.ToArray)
			End Using
			Return returnValue
		End Function

		''' <summary>
		''' Shared flag read during deserialization; it is set only under the lock in
		''' FromSerialized.
		''' </summary>
		Friend Shared Property ClonesShallSupportDynamicFields() As Boolean

		''' <summary>
		''' Inverse of Serialize().
		''' </summary>
		Public Shared Function FromSerialized(ByVal serialized As String, ByVal supportsDynamicFields As Boolean) As QueryDefinition
			Dim returnValue As QueryDefinition
			Using reader As New StringReader(serialized)
				Dim deserializer As New XmlSerializer(GetType(QueryDefinition))
				' The lock keeps another thread from changing the shared flag while this
				' deserialization runs. The flag keeps its value afterwards.
				SyncLock myCloneQueryLockObject
					ClonesShallSupportDynamicFields = supportsDynamicFields
					returnValue = DirectCast(deserializer.Deserialize(reader), QueryDefinition)
				End SyncLock
			End Using
			Return returnValue
		End Function

		Public Overrides Function ToString() As String
			If Root Is Nothing Then
				Return "Leere Abfrage"
			Else
				Return "Abfrage beginnt mit '" & Root.TableFriendlyName & "'."
			End If
		End Function

		Public Sub RemoveUnusedItems()
			If Not Root Is Nothing Then
				Root.RemoveUnusedItems()
			End If
		End Sub

		Public Property SuppressDuplicates() As Boolean

		Public Property AllowAllFields() As Boolean
			Get
				Return myAllowAllFields
			End Get
			Set(ByVal value As Boolean)
				' Also decides whether FillCommand works on a clone. The root's valid field infos
				' are reset because they depend on this setting.
				myAllowAllFields = value
				If myRoot IsNot Nothing Then
					myRoot.ResetValidFieldInfos()
				End If
			End Set
		End Property

		Public Property TopClause() As TopClauseStyle
			Get
				Return myTopClause
			End Get
			Set(ByVal value As TopClauseStyle)
				' Normalizes the number. AllRows sets it to 0, TopNRows raises it to at least 1,
				' and TopNPercent forces 1 when it lies outside 1 to 99. Example: switching from
				' TopNRows with 500 to TopNPercent resets it to 1.
				Select Case value
					Case Is = TopClauseStyle.AllRows
						myTopClauseNumber = 0
					Case Is = TopClauseStyle.TopNRows
						If myTopClauseNumber < 1 Then
							myTopClauseNumber = 1
						End If
					Case Is = TopClauseStyle.TopNPercent
						If myTopClauseNumber < 1 Or myTopClauseNumber > 99 Then
							myTopClauseNumber = 1
						End If
				End Select
				myTopClause = value
			End Set
		End Property

		Public Property TopClauseNumber() As Integer
			Get
				Return myTopClauseNumber
			End Get
			Set(ByVal value As Integer)
				' A value of 0 switches the style to AllRows, and values above 99 are rejected
				' only in percent mode. A positive number set while the style is AllRows leaves
				' the style unchanged.
				If value < 0 Then Throw New PropertyOutOfRangeException("TopClauseNumber")
				If value = 0 Then
					myTopClause = TopClauseStyle.AllRows
				ElseIf (myTopClause = TopClauseStyle.TopNPercent) And value > 99 Then
					Throw New PropertyOutOfRangeException("TopClauseNumber")
				End If
				myTopClauseNumber = value
			End Set
		End Property

		''' <summary>
		''' Creates an independent copy of this query.
		''' </summary>
		Public Function Clone() As QueryDefinition
			' Deep copy through an XML round trip, using this instance's SupportsDynamicFields.
			Dim returnValue As QueryDefinition = QueryDefinition.FromSerialized(Serialize, Me.SupportsDynamicFields)
			' ActualParameterValues is XmlIgnore, so the values are recollected on the copy and
			' copied over by index. This relies on both trees yielding their parameters in the
			' same order, which the assertion checks by count.
			If returnValue.Root IsNot Nothing AndAlso ActualParameterValues IsNot Nothing AndAlso ActualParameterValues.Count > 0 Then
				returnValue.CollectRuntimeParameters()
				Debug.Assert(ActualParameterValues.Count = returnValue.ActualParameterValues.Count, "ActualParameters.Count differs on clone.")
				For index As Integer = 0 To ActualParameterValues.Count - 1
					returnValue.ActualParameterValues(index).Value = ActualParameterValues(index).Value
				Next
			End If
			' XmlIgnore as well, so it is copied explicitly.
			returnValue.CommandTimeoutSeconds = Me.CommandTimeoutSeconds
			Return returnValue
		End Function

		''' <summary>
		''' Makes every row-describing field of the node's table except the primary key selected,
		''' following references into master tables through EnsureField.
		''' </summary>
		Private Sub EnsureRowDescribingFields(ByVal node As TableNodeBase, ByVal useLeftJoins As Boolean)
			For Each describingField As IndexField In node.Table.RowDescribingIndex.Fields
				If describingField.Field IsNot node.Table.PrimaryKeyField Then
					EnsureField(node, describingField.Field, useLeftJoins)
				End If
			Next
		End Sub

		''' <summary>
		''' A plain field is displayed, adding its info when missing. A reference gets a child node
		''' only if ValidReferences has a unique match; otherwise nothing is added. Once a join is
		''' left, because it was requested or the reference is nullable, useLeftJoins stays True for
		''' deeper levels and arbitrary restrictions are dropped on those joins.
		''' </summary>
		Private Sub EnsureField(ByVal node As TableNodeBase, ByVal field As Field, ByVal useLeftJoins As Boolean)
			Dim referencingField As ReferenceField = TryCast(field, ReferenceField)
			If referencingField Is Nothing Then
				Dim info As FieldInfo = node.FieldInfos(field)
				If info Is Nothing Then info = node.FieldInfos.Add(field)
				info.DisplayValue = True
			Else
				Dim referenceNode As ReferenceNodeBase = node.Nodes(referencingField)
				If referenceNode Is Nothing Then
					Dim connectedField As ValidReference = node.Nodes.ValidReferences.GetUniqueItem(referencingField)
					If connectedField IsNot Nothing Then
						referenceNode = node.Nodes.Add(connectedField)
						If useLeftJoins OrElse referencingField.IsNullable Then
							referenceNode.JoinType = ReferenceNodeJoinType.LeftJoin
							referenceNode.IncludeArbitraryRestrictionExpressions = False
							useLeftJoins = True
						End If
					End If
				End If
				If referenceNode IsNot Nothing Then
					EnsureRowDescribingFields(referenceNode, useLeftJoins)
				End If
			End If
		End Sub

		''' <summary>
		''' Walks the shortest reference path from Root, reusing existing child nodes and adding
		''' missing ones, and returns the node for the table. Root must be set.
		''' </summary>
		Public Function EnsureTableNode(ByVal table As Table, ByVal includeNullableReferences As Boolean) As TableNodeBase

			Dim node As TableNodeBase
			Dim shortestPath As ReferenceField()

			If Root.Table Is table Then Return Root
			node = Root
			shortestPath = Root.Table.FindShortestPath(table, True, includeNullableReferences)
			For Each pathField As ReferenceField In shortestPath
				If node.Nodes.Contains(pathField) Then
					node = node.Nodes(pathField)
				Else
					node = node.Nodes.Add(pathField.MasterTable)
				End If
			Next
			Return node

		End Function

		Public Function EnsureFieldInfo(ByVal field As Field, ByVal includeNullableReferences As Boolean) As FieldInfo
			' The field's Parent is its table, which is the node that gets created or found.
			Return EnsureTableNode(field.Parent, includeNullableReferences).EnsureFieldInfo(field)
		End Function

		Public Function FindFieldInfo(ByVal field As Field) As FieldInfo
			If field Is Nothing Then Throw New ArgumentNullException("field")
			If Root Is Nothing Then
				Return Nothing
			End If
			' Returns Nothing for a query without a root.
			Return Root.FindFieldInfo(field)
		End Function

		Public Property CustomPrecedingOrderByExpression() As String
			Get
				Return myCustomPrecedingOrderByExpression
			End Get
			Set(ByVal value As String)
				' Nothing is stored as an empty string, so the command builder never receives
				' Nothing.
				If value Is Nothing Then
					myCustomPrecedingOrderByExpression = String.Empty
				Else
					myCustomPrecedingOrderByExpression = value
				End If
			End Set
		End Property

		''' <summary>
		''' The field is cleared before Cancel, so a second call does nothing. A failure from Cancel
		''' is logged, not thrown.
		''' </summary>
		Public Sub CancelQueryExecution()
			If Not myRunningDatabaseCommand Is Nothing Then
				Try
					Dim command As IDbCommand = myRunningDatabaseCommand
					myRunningDatabaseCommand = Nothing
					myWasRunningDatabaseCommandCancelled = True
					command.Cancel()
				Catch exc As Exception
					Log(exc)
				End Try
			End If
		End Sub

		''' <summary>
		''' Stays True until the next command starts.
		''' </summary>
		Public ReadOnly Property WasQueryExecutionCancelled() As Boolean
			Get
				Return myWasRunningDatabaseCommandCancelled
			End Get
		End Property

		''' <summary>
		''' Adapts a live reader for the streaming path of LoadFormattedData.
		''' </summary>
		Private Class DataReaderStepper
			Implements QueryDefinition.IDataRowStepper

			Private myReader As IDataReader

			Public Sub New(ByVal reader As IDataReader)
				If reader Is Nothing Then Throw New ArgumentNullException("reader")
				myReader = reader
			End Sub

			Public Function Read() As Boolean Implements QueryDefinition.IDataRowStepper.Read
				Return myReader.Read
			End Function

			Public Function GetValue(ByVal fieldIndex As Integer) As Object Implements QueryDefinition.IDataRowStepper.GetValue
				Return myReader(fieldIndex)
			End Function

		End Class

		''' <summary>
		''' One reading contract, so the formatting loop works the same way on a loaded table or a
		''' live reader.
		''' </summary>
		Private Interface IDataRowStepper
			Function Read() As Boolean
			Function GetValue(ByVal fieldIndex As Integer) As Object
		End Interface

		Private Class DataTableStepper
			Implements IDataRowStepper

			Private myData As DataTable
			''' <summary>
			''' Starts at -1 before the first row. GetValue is valid only after Read has returned
			''' True.
			''' </summary>
			Private myRowIndex As Integer = -1

			Private myCurrentRow As DataRow

			Public Sub New(ByVal data As DataTable)
				If data Is Nothing Then Throw New ArgumentNullException("data")
				myData = data
			End Sub

			Public Function Read() As Boolean Implements IDataRowStepper.Read
				If myRowIndex < myData.Rows.Count - 1 Then
					myRowIndex += 1
					myCurrentRow = myData.Rows(myRowIndex)
					Return True
				End If
				Return False
			End Function

			Public Function GetValue(ByVal fieldIndex As Integer) As Object Implements IDataRowStepper.GetValue
				Return myCurrentRow(fieldIndex)
			End Function

		End Class


	End Class

End Namespace
