' Runs an ad-hoc query definition on a background worker, binds the formatted result to a grid and
' lets the user open referenced records or run table actions from it. Execute clones the editable
' query, fills its parameters and starts CBackgroundWorker; DoWork loads the formatted data,
' progress events update the label at most once per second, and RunWorkerCompleted rebuilds the
' columns only when the output layout changed, binds, formats and reselects a row. On every
' current-cell change the control refreshes the browse button, raises SelectedDataFieldChanged and
' saves row re-identification values, which the next completion uses to find the same row again.
' The flags myIsRunning and myProcessResults are shared between the worker thread and the UI
' thread; mySkipRowReIdentification and myIsFormatting suppress handlers while the grid is being
' rebuilt or formatted.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms

#If CODE_ANALYSIS Then
<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Scope:="type", Target:="MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl+SelectedDataFieldChangedEventArgs")> 
<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1032:ImplementStandardExceptionConstructors", Scope:="type", Target:="MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl+FieldColumnMovedArgs")> 
#End If

Public Class AdHocAnalysisQueryExecutionControl

#Region " Events"

	Public Event QueryStarted As EventHandler
	''' <summary>
	''' Raised by Execute right after RunWorkerAsync succeeds, so a retry after a busy worker raises
	''' it once per successful start.
	''' </summary>
	Protected Sub OnQueryStarted()
		RaiseEvent QueryStarted(Me, EventArgs.Empty)
	End Sub

	Public Event QueryFinished As EventHandler
	''' <summary>
	''' Raised from RunWorkerCompleted after the grid is re-enabled, but only when that handler
	''' processes results; errors, empty results and aborts still raise it.
	''' </summary>
	Protected Sub OnQueryFinished()
		RaiseEvent QueryFinished(Me, EventArgs.Empty)
	End Sub

	Public Event SelectedDataFieldChanged As EventHandler(Of SelectedDataFieldChangedEventArgs)
	''' <summary>
	''' EnableDisableBrowsing passes parameterless args rather than Nothing when the current cell
	''' has no result row, so handlers always get an object.
	''' </summary>
	Protected Sub OnSelectedDataFieldChanged(ByVal e As SelectedDataFieldChangedEventArgs)
		If e Is Nothing Then
			Throw New ArgumentNullException("e")
		End If

		RaiseEvent SelectedDataFieldChanged(Me, e)
	End Sub

	''' <summary>
	''' Describes the record behind the current cell: both data rows, the referenced table and
	''' field, every key column value of the row, and the key of the field's table; the
	''' parameterless form carries Nothing rows, an empty key dictionary and Guid.Empty.
	''' </summary>
	Public Class SelectedDataFieldChangedEventArgs
		Inherits EventArgs

		Private myUnformattedRow As DataRow
		Private myFormattedRow As DataRow
		Private myTable As Table
		Private myFieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo
		Private myKeyValues As KeyValuesByAliasDictionary
		Private myKey As Guid

		Public Sub New()
			MyBase.New()
			myKeyValues = New KeyValuesByAliasDictionary

		End Sub

		''' <summary>
		''' formattedRow and keyValues are mandatory; unformattedRow may be Nothing when the query
		''' ran without KeepUnformattedData, and table or fieldInfo are Nothing when the cell is not
		''' a table-reference field.
		''' </summary>
		Public Sub New(ByVal unformattedRow As DataRow, ByVal formattedRow As DataRow, _
			ByVal table As Table, ByVal fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo, _
			ByVal keyValues As KeyValuesByAliasDictionary, ByVal key As Guid)

			If formattedRow Is Nothing Then
				Throw New ArgumentNullException("row")
			End If
			If keyValues Is Nothing Then
				Throw New ArgumentNullException("keyValues")
			End If

			myUnformattedRow = unformattedRow
			myFormattedRow = formattedRow
			myTable = table
			myFieldInfo = fieldInfo
			myKeyValues = keyValues
			myKey = key

		End Sub

		Public ReadOnly Property UnformattedRow() As DataRow
			Get
				Return myUnformattedRow
			End Get
		End Property

		Public ReadOnly Property FormattedRow() As DataRow
			Get
				Return myFormattedRow
			End Get
		End Property

		Public ReadOnly Property Table() As Table
			Get
				Return myTable
			End Get
		End Property

		Public ReadOnly Property FieldInfo() As ApplicationCreator.AdHocAnalysis.FieldInfo
			Get
				Return myFieldInfo
			End Get
		End Property

		Public ReadOnly Property KeyValues() As KeyValuesByAliasDictionary
			Get
				Return myKeyValues
			End Get
		End Property

		Public ReadOnly Property Key() As Guid
			Get
				Return myKey
			End Get
		End Property

	End Class

	Public Event DataDoubleClicked As EventHandler
	Protected Sub OnDataDoubleClicked()
		RaiseEvent DataDoubleClicked(Me, EventArgs.Empty)
	End Sub

	Public Event FieldColumnMoved As EventHandler(Of FieldColumnMovedArgs)
	''' <summary>
	''' NewIndex is the grid's raw DisplayIndex, which still counts the statistics column, unlike
	''' the DisplayOrder written into the field info.
	''' </summary>
	Protected Sub OnFieldColumnMoved(ByVal e As FieldColumnMovedArgs)
		RaiseEvent FieldColumnMoved(Me, e)
	End Sub

	Public Class FieldColumnMovedArgs
		Inherits EventArgs

		Public Sub New(ByVal field As Field, ByVal newIndex As Integer)
			If field Is Nothing Then
				Throw New ArgumentNullException("field")
			End If

			Me.Field = field
			Me.NewIndex = newIndex

		End Sub

		Public ReadOnly Property Field As Field

		Public ReadOnly Property NewIndex As Integer

	End Class

	''' <summary>
	''' Bundles the worker's input so DoWork reads a fixed query clone and flag instead of the
	''' control's properties from another thread.
	''' </summary>
	Private Class QueryLaunchArguments

		Private myQuery As ApplicationCreator.AdHocAnalysis.QueryDefinition
		Public ReadOnly Property Query() As ApplicationCreator.AdHocAnalysis.QueryDefinition
			Get
				Return myQuery
			End Get
		End Property

		Private myKeepUnformattedData As Boolean
		Public ReadOnly Property KeepUnformattedData() As Boolean
			Get
				Return myKeepUnformattedData
			End Get
		End Property

		Public Sub New(ByVal query As ApplicationCreator.AdHocAnalysis.QueryDefinition, ByVal keepUnformattedData As Boolean)
			MyBase.New()

			If query Is Nothing Then
				Throw New ArgumentNullException("query")
			End If

			myQuery = query
			myKeepUnformattedData = keepUnformattedData

		End Sub

	End Class

#End Region

#Region " Properties/Methods"

	''' <summary>
	''' Clone of myQuery that is currently executing or was executed last; WithEvents so its
	''' progress and runtime-parameter events reach this control, while the user can keep editing
	''' myQuery.
	''' </summary>
	Private WithEvents myExecutedQuery As ApplicationCreator.AdHocAnalysis.QueryDefinition
	Private myQuery As ApplicationCreator.AdHocAnalysis.QueryDefinition
	Private myEnableBrowsing As Boolean
	''' <summary>
	''' Result of the last completed run; Nothing while a run is in progress, after an error or when
	''' nothing was returned, which disables browsing and copying.
	''' </summary>
	Private myQueryResult As ApplicationCreator.AdHocAnalysis.QueryDefinition.FormattedData
	''' <summary>
	''' Time of the last progress report, used to throttle reports to one per second.
	''' </summary>
	Private myLastProgressTime As DateTime
	''' <summary>
	''' Set by the worker thread for the duration of DoWork; CancelExecution polls it.
	''' </summary>
	Private myIsRunning As Boolean
	''' <summary>
	''' Cleared by cancellation; RunWorkerCompleted ignores the result while it is False.
	''' </summary>
	Private myProcessResults As Boolean
	''' <summary>
	''' True while FormatColumns runs, so the mouse handlers and AutoSizeColumns leave the wait
	''' cursor alone.
	''' </summary>
	Private myIsFormatting As Boolean
	Private myColumnAutoSizeStyle As AutoSizeStyle = AutoSizeStyle.UserDefined
	Private myCenterCellStyle As DataGridViewCellStyle
	Private myRightCellStyle As DataGridViewCellStyle
	''' <summary>
	''' Output fields the current grid columns were built for; compared with the next result to
	''' decide whether the columns must be rebuilt.
	''' </summary>
	Private myOutputFields As ApplicationCreator.AdHocAnalysis.OutputFieldCollection
	Private myIncludeStatistics As Boolean
	''' <summary>
	''' Set while RunWorkerCompleted clears and rebinds the grid, so current-cell and column-order
	''' changes caused by rebinding are not recorded.
	''' </summary>
	Private mySkipRowReIdentification As Boolean
	''' <summary>
	''' Snapshot of the selected row's re-identification value and its neighbours' values, taken
	''' from the unformatted data.
	''' </summary>
	Private myLastRowReIdentificationFieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo
	Private myLastRowReIdentificationValue As Object
	Private myLastRowReIdentificationPreviousRowValue As Object
	Private myLastRowReIdentificationNextRowValue As Object
	''' <summary>
	''' Default icons shared by all instances and created on first use.
	''' </summary>
	Private Shared myOpenTableImage As Drawing.Bitmap
	Private Shared myTableActionImage As Drawing.Bitmap

	<Serializable()> _
	Public Class KeyValuesByAliasDictionary

		Inherits Dictionary(Of String, Guid)

		Public Sub New()
			MyBase.New()

		End Sub

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)

		End Sub

	End Class

	''' <summary>
	''' Applies captions, visibility, alignment and sorting to the bound columns; relies on
	''' myExecutedQuery, myOutputFields and myQueryResult being set for the current binding. Output
	''' field i styles grid column i + startIndex because the statistics column, when present, sits
	''' at index 0; with statistics, field 2 styles grid column 3 and takes the caption of formatted
	''' column 3.
	''' </summary>
	Private Sub FormatColumns()
		If CDataGridView.Columns.Count > 0 Then
			myIsFormatting = True
			Me.Cursor = Cursors.WaitCursor
			Try
				Dim startIndex As Integer
				Dim defaultStyle As DataGridViewCellStyle
				If myExecutedQuery.IncludeStatistics Then
					With CDataGridView.Columns(0)
						.DefaultCellStyle.BackColor = SystemColors.ControlLight
						.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
						.SortMode = DataGridViewColumnSortMode.NotSortable
					End With
					startIndex = 1
				Else
					startIndex = 0
				End If

				defaultStyle = CDataGridView.DefaultCellStyle
				' The two styles are created once and shared by reference, which is why each
				' assignment below is skipped when the column already holds the same instance.
				If myCenterCellStyle Is Nothing Then
					myCenterCellStyle = New DataGridViewCellStyle
					myCenterCellStyle.Alignment = DataGridViewContentAlignment.TopCenter

					myRightCellStyle = New DataGridViewCellStyle
					myRightCellStyle.Alignment = DataGridViewContentAlignment.TopRight
				End If

				For i As Integer = 0 To myOutputFields.Count - 1
					Dim j As Integer = i + startIndex
					If j < CDataGridView.Columns.Count Then
						Dim fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo = myOutputFields(i)

						With CDataGridView.Columns(j)
							.SortMode = DataGridViewColumnSortMode.NotSortable
							.HeaderText = myQueryResult.FormattedData.Columns(startIndex + i).Caption
							.Visible = fieldInfo.Visible

							' Ungrouped fields follow the field's alignment, with bitmap fields
							' only getting a centred header; TimeSpan and Percent groupings also
							' follow the field's alignment, and every other grouping gets a
							' centred header over right-aligned cells.
							If fieldInfo.GroupCalculation = ApplicationCreator.AdHocAnalysis.FieldInfo.GroupCalculationType.None Then
								If TypeOf fieldInfo.Field Is ApplicationCreator.FieldTypes.BitmapAttachmentField Then
									If .HeaderCell.Style IsNot myCenterCellStyle Then .HeaderCell.Style = myCenterCellStyle

								Else
									Select Case fieldInfo.Field.Alignment
										Case ApplicationCreator.FieldAlignment.Left
											If .HeaderCell.Style IsNot defaultStyle Then .HeaderCell.Style = defaultStyle
											If .DefaultCellStyle IsNot defaultStyle Then .DefaultCellStyle = defaultStyle

										Case ApplicationCreator.FieldAlignment.Right
											If .HeaderCell.Style IsNot myCenterCellStyle Then .HeaderCell.Style = myCenterCellStyle
											If .DefaultCellStyle IsNot myRightCellStyle Then .DefaultCellStyle = myRightCellStyle

										Case ApplicationCreator.FieldAlignment.Center
											If .HeaderCell.Style IsNot myCenterCellStyle Then .HeaderCell.Style = myCenterCellStyle
											If .DefaultCellStyle IsNot myCenterCellStyle Then .DefaultCellStyle = myCenterCellStyle
									End Select
								End If

							ElseIf fieldInfo.GroupCalculation = ApplicationCreator.AdHocAnalysis.FieldInfo.GroupCalculationType.TimeSpan _
									OrElse fieldInfo.GroupCalculation = ApplicationCreator.AdHocAnalysis.FieldInfo.GroupCalculationType.Percent Then

								Select Case fieldInfo.Field.Alignment
									Case ApplicationCreator.FieldAlignment.Left
										If .HeaderCell.Style IsNot defaultStyle Then .HeaderCell.Style = defaultStyle
										If .DefaultCellStyle IsNot defaultStyle Then .DefaultCellStyle = defaultStyle

									Case ApplicationCreator.FieldAlignment.Right
										If .HeaderCell.Style IsNot myCenterCellStyle Then .HeaderCell.Style = myCenterCellStyle
										If .DefaultCellStyle IsNot myRightCellStyle Then .DefaultCellStyle = myRightCellStyle

									Case ApplicationCreator.FieldAlignment.Center
										If .HeaderCell.Style IsNot myCenterCellStyle Then .HeaderCell.Style = myCenterCellStyle
										If .DefaultCellStyle IsNot myCenterCellStyle Then .DefaultCellStyle = myCenterCellStyle
								End Select

							Else
								If .HeaderCell.Style IsNot myCenterCellStyle Then .HeaderCell.Style = myCenterCellStyle
								If .DefaultCellStyle IsNot myRightCellStyle Then .DefaultCellStyle = myRightCellStyle

							End If
						End With	'.Columns(j)
					End If	'j < CDataGridView.Columns.Count
				Next	'Loop i

				' Shades the statistic rows, which sit at the bottom: walks upward from the last
				' row while the first cell holds text and stops at the first row whose first cell
				' is empty or null.
				If myIncludeStatistics Then
					Dim i As Integer = CDataGridView.Rows.Count - 1
					Do While i >= 0 AndAlso CDataGridView.Rows(i).Cells(0).Value?.ToString.Length > 0
						CDataGridView.Rows(i).DefaultCellStyle.BackColor = SystemColors.ControlLight
						i -= 1
					Loop
				End If

			Finally
				Me.Cursor = Cursors.Default
				myIsFormatting = False
			End Try
		End If
	End Sub

	''' <summary>
	''' Convenience overload that evaluates the grid's current cell.
	''' </summary>
	Private Function CanBrowse(ByRef table As Table, ByRef fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo, ByRef unformattedRow As DataRow, ByRef formattedRow As DataRow, ByRef keyValues As KeyValuesByAliasDictionary, ByRef key As Guid) As Boolean
		Return CanBrowse(CDataGridView.CurrentCell, table, fieldInfo, unformattedRow, formattedRow, keyValues, key)
	End Function

	''' <summary>
	''' Resolves a cell to the record key of the table its field references. All outputs are reset
	''' first, so callers see empty values whenever it returns False. Returns True only when the
	''' field is a table-reference field, the result has a key column for it and the key is not
	''' Guid.Empty; with onlyWithBrowsing it also needs EnableBrowsing and a master form on the
	''' table.
	''' </summary>
	Private Function GetPrimaryKeyInfo _
			(ByVal cell As DataGridViewCell, ByVal onlyWithBrowsing As Boolean, _
			ByRef table As Table, ByRef fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo, _
			ByRef unformattedRow As DataRow, ByRef formattedRow As DataRow, _
			ByRef keyValues As KeyValuesByAliasDictionary, ByRef key As Guid) _
			As Boolean
		table = Nothing
		fieldInfo = Nothing
		unformattedRow = Nothing
		formattedRow = Nothing
		keyValues = New KeyValuesByAliasDictionary
		key = Guid.Empty

		'If we have already executed the data, and a valid current cell is present, then
		'try to find a table key value for it in the query results
		If myExecutedQuery IsNot Nothing AndAlso myQueryResult IsNot Nothing AndAlso cell IsNot Nothing Then
			Dim index As Integer = cell.OwningRow.Index
			If index >= 0 AndAlso index < myQueryResult.RowCount Then
				If myQueryResult.UnformattedData Is Nothing Then
					unformattedRow = Nothing
				Else
					unformattedRow = myQueryResult.UnformattedData.Rows(index)
				End If
				formattedRow = myQueryResult.FormattedData.Rows(index)

				'Make sure to also load any other key values for the query results
				For Each kvp As DataColumn In myQueryResult.KeyColumns.Keys
					' Collects every key column of this row, keyed by column name, whether or not
					' the cell's own field has a key.
					keyValues.Add(kvp.ColumnName, myQueryResult.KeyColumns(kvp)(index))
				Next
			End If

			Dim outputFields As ApplicationCreator.AdHocAnalysis.OutputFieldCollection = myExecutedQuery.GetOutputFields
			fieldInfo = Nothing
			Dim col As DataColumn = Nothing

			'Find the associated table guid field must be found for the cell
			If SelectFullRowsOnly Then
				Dim dc As Field = GetValidatedFullRowTableGuidField()
				If dc IsNot Nothing Then
					fieldInfo = outputFields.Where(Function(info) info.Field Is dc).FirstOrDefault
					If fieldInfo IsNot Nothing Then
						col = myQueryResult.FormattedData.Columns(fieldInfo.AliasName)
					End If
				End If
			Else
				col = myQueryResult.FormattedData.Columns(cell.OwningColumn.DataPropertyName)
				If col IsNot Nothing Then
					' Output fields map to the last outputFields.Count formatted columns: with 5
					' columns and 4 fields, ordinal 1 gives 1 - 5 + 4 = 0, the first field, and
					' the statistics column at ordinal 0 gives -1, so no field.
					Dim i As Integer = col.Ordinal - myQueryResult.FormattedData.Columns.Count + outputFields.Count
					If i >= 0 Then
						fieldInfo = outputFields(i)
					End If
				End If
			End If

			If fieldInfo IsNot Nothing Then
				' Only table-reference fields yield a table; for any other field type table stays
				' Nothing and no key is returned.
				table = TryCast(fieldInfo.Field, ApplicationCreator.FieldTypes.TableGuidFieldBase)?.ReferencedTable

				If index < myQueryResult.RowCount AndAlso myQueryResult.KeyColumns.ContainsKey(col) AndAlso table IsNot Nothing AndAlso _
						(onlyWithBrowsing = False OrElse (myEnableBrowsing = True AndAlso table.MasterForm IsNot Nothing)) Then
					' The key column is looked up by the same DataColumn object found above, so a
					' column from another table never matches.
					key = myQueryResult.KeyColumns(col)(index)

					Return key.Equals(Guid.Empty) = False
				End If
			End If
		End If

		Return False
	End Function

	''' <summary>
	''' Browse-specific check: same lookup as GetPrimaryKeyInfo, but the table must also be openable
	''' in a master form.
	''' </summary>
	Private Function CanBrowse _
			(ByVal cell As DataGridViewCell, ByRef table As Table, ByRef fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo, _
			ByRef unformattedRow As DataRow, ByRef formattedRow As DataRow, _
			ByRef keyValues As KeyValuesByAliasDictionary, ByRef key As Guid) _
			As Boolean
		table = Nothing
		fieldInfo = Nothing
		unformattedRow = Nothing
		formattedRow = Nothing
		keyValues = New KeyValuesByAliasDictionary
		key = Guid.Empty

		Return GetPrimaryKeyInfo(cell, True, table, fieldInfo, unformattedRow, formattedRow, keyValues, key)
	End Function

	''' <summary>
	''' Syncs the browse button with the current cell: visible when browsing is enabled, enabled
	''' only when the cell also resolves to a key, with a tooltip naming the table.
	''' </summary>
	Private Sub EnableDisableBrowsing(ByVal raiseEvents As Boolean)
		Dim table As Table = Nothing
		Dim fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo = Nothing
		Dim unformattedRow As DataRow = Nothing
		Dim formattedRow As DataRow = Nothing
		Dim keyValues As KeyValuesByAliasDictionary = Nothing
		Dim key As Guid
		Dim canBrowseCurrent As Boolean = CanBrowse(table, fieldInfo, unformattedRow, formattedRow, keyValues, key)

		CBrowse.Enabled = If(myEnableBrowsing = False, False, canBrowseCurrent)
		CBrowse.Visible = myEnableBrowsing
		If CBrowse.Enabled Then
			CToolTip.SetToolTip(CBrowse, table.FriendlyName & " öffnen")
		Else
			CToolTip.SetToolTip(CBrowse, String.Empty)
		End If

		' The EnableBrowsing setter passes False so changing the property raises no selection
		' event.
		If raiseEvents Then
			If formattedRow Is Nothing Then
				OnSelectedDataFieldChanged(New SelectedDataFieldChangedEventArgs)
			Else
				OnSelectedDataFieldChanged(New SelectedDataFieldChangedEventArgs(unformattedRow, formattedRow, table, fieldInfo, keyValues, key))
			End If
		End If
	End Sub

	''' <summary>
	''' Opens the referenced record in its table's master form; does nothing when the current cell
	''' does not resolve to a browsable key.
	''' </summary>
	Private Sub Browse()
		Dim table As Table = Nothing
		Dim fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo = Nothing
		Dim unformattedRow As DataRow = Nothing
		Dim formattedRow As DataRow = Nothing
		Dim keyValues As KeyValuesByAliasDictionary = Nothing
		Dim key As Guid

		If CanBrowse(table, fieldInfo, unformattedRow, formattedRow, keyValues, key) Then
			ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(table.MasterForm, key)
		End If
	End Sub

	''' <summary>
	''' Prefers the icon from the table's icon hint and falls back to the shared default bitmap.
	''' </summary>
	Private Function GetOpenTableImage(ByVal table As Table) As Drawing.Bitmap
		Dim hint As Hints.TableIconHint = table.Hints.FindFirst(Of Hints.TableIconHint)()
		If hint IsNot Nothing Then
			Return hint.IconAsBitmap
		Else
			If myOpenTableImage Is Nothing Then
				myOpenTableImage = My.Resources.DefaultOpenTableTaskPaneIcon.ToBitmap
			End If
			Return myOpenTableImage
		End If
	End Function

	''' <summary>
	''' Builds and shows the right-click menu for a cell. It uses onlyWithBrowsing False, so table
	''' actions are offered even when browsing is off. The menu is cleared on every call and shown
	''' only if it gets at least one item; nothing appears when the key has no row in the table.
	''' </summary>
	Private Sub OfferTableActions(ByVal cell As DataGridViewCell, ByVal mouseClickLocation As Drawing.Point)

		Dim table As Table = Nothing
		Dim fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo = Nothing
		Dim unformattedRow As DataRow = Nothing
		Dim formattedRow As DataRow = Nothing
		Dim keyValues As New KeyValuesByAliasDictionary
		Dim key As Guid = Guid.Empty
		Dim validPrimaryKey As Boolean = GetPrimaryKeyInfo _
			(cell, False, table, fieldInfo, unformattedRow, formattedRow, keyValues, key)

		'Construct the context menu.
		'HINT: This CContextMenuStrip is designed as a child control at design-time because there were some strange
		'      rendering problems when it was declared as a simple ContextMenuStrip on a MainForm.
		Me.CContextMenuStrip.Items.Clear()

		'Only offer table actions if the current data field holds a table record
		If validPrimaryKey Then
			'Determine whether a correct SID column is available
			Dim tblA As New DataAccessorTypes.TableAccessor(table)
			Dim tblR As DataRow = tblA.FindRow(key)
			If tblR IsNot Nothing Then

				'Retrieve all applicable table/record actions
				Dim actionArgs As New TableActionArgs(table, tblR, Nothing, Nothing, tblA)
				' Keeps actions allowed without a form that MayOffer accepts; CanOffer below only
				' decides whether the listed item is enabled.
				Dim tblActions As List(Of TableActionBase) = (From action As TableActionBase In table.TableActions Where _
					action.AreOptionsSet(TableActionOptions.AllowedWithoutForm) AndAlso action.MayOffer(actionArgs)).ToList
				If (EnableBrowsing = True AndAlso table.MasterForm IsNot Nothing) OrElse tblActions.Count > 0 Then
					If EnableBrowsing = True AndAlso table.MasterForm IsNot Nothing Then
						' The lambda captures this call's table and key, so the item opens the
						' record the menu was built for.
						Me.CContextMenuStrip.Items.Add(table.FriendlyName + " öffnen...", Nothing, _
							Sub() ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(table.MasterForm, key) _
							).Image = GetOpenTableImage(table)
					End If

					If tblActions.Count > 0 Then
						If myTableActionImage Is Nothing Then
							myTableActionImage = My.Resources.DefaultProcedureTaskPaneIcon.ToBitmap
						End If

						For Each action As TableActionBase In tblActions
							Dim item As ToolStripItem = Me.CContextMenuStrip.Items.Add( _
								action.FriendlyName & _
								If(action.AreOptionsSet(TableActionOptions.AskBeforeInvocation), "...", String.Empty), _
								Nothing, _
								Sub()
									' Actions flagged AskBeforeInvocation get an ellipsis in
									' their caption and ask before running.
									If action.AreOptionsSet(TableActionOptions.AskBeforeInvocation) = False _
											OrElse MessageBox.Show(Me, action.FriendlyName + " ausführen?", Me.Text, _
											MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK Then

										action.Action(actionArgs)
									End If
								End Sub)
							' Actions that may be offered but cannot run now stay visible as
							' disabled items.
							item.Enabled = action.CanOffer(actionArgs)
							item.ToolTipText = action.Description
							item.Image = myTableActionImage
						Next
					End If

					Me.CContextMenuStrip.Show(CDataGridView, mouseClickLocation)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Builds a per-form, per-control configuration key for the auto-size setting; before the
	''' control has a parent form it returns an empty key and callers skip loading and saving.
	''' </summary>
	Private Function GetOptionKey() As String
		If Me.ParentForm Is Nothing Then
			Return String.Empty
		Else
			Return "AdHocAnalysisQueryExecutionColumnAutoSize_" + Me.ParentForm.Name + "_" + Me.Name
		End If
	End Function

	''' <summary>
	''' Resizes all columns to their content once; the cursor is left alone while FormatColumns owns
	''' it.
	''' </summary>
	Private Sub AutoSizeColumns()
		Me.Cursor = Cursors.WaitCursor
		Try
			CDataGridView.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

		Finally
			If myIsFormatting = False Then
				Me.Cursor = Cursors.Default
			End If
		End Try
	End Sub

	''' <summary>
	''' Records where the selection is so the next run can select the same row; needs unformatted
	''' data, so it does nothing unless KeepUnformattedData was set. With re-identification values
	''' 10, 20, 30 and row 1 current it stores 20, with 10 as previous and 30 as next; the first row
	''' stores no previous value and the last no next value.
	''' </summary>
	Private Sub SaveRowReIdentification()
		'Store a unique identifier for re-identifying the row in easy(ier) searches
		If mySkipRowReIdentification = False AndAlso myExecutedQuery IsNot Nothing AndAlso myQueryResult IsNot Nothing AndAlso myQueryResult.UnformattedData IsNot Nothing Then
			Dim currentCell As DataGridViewCell = CDataGridView.CurrentCell
			If currentCell IsNot Nothing AndAlso currentCell.RowIndex >= 0 AndAlso currentCell.RowIndex < myQueryResult.UnformattedData.Rows.Count Then
				'Find out what field is used for the re-identification
				Dim myFirstOutputField As ApplicationCreator.AdHocAnalysis.FieldInfo = myExecutedQuery.GetFirstOutputFieldUsedForRowReIdentification
				If myFirstOutputField IsNot Nothing Then
					'Store the re-identification value of the current row
					myLastRowReIdentificationFieldInfo = myFirstOutputField
					myLastRowReIdentificationValue = myQueryResult.UnformattedData.Rows(currentCell.RowIndex).Item(myFirstOutputField.AliasName)

					'Store the same field value from the previous row
					If currentCell.RowIndex > 0 Then
						myLastRowReIdentificationPreviousRowValue = myQueryResult.UnformattedData.Rows(currentCell.RowIndex - 1).Item(myFirstOutputField.AliasName)
					Else
						myLastRowReIdentificationPreviousRowValue = Nothing
					End If

					'Store the same field value from the next row
					If currentCell.RowIndex < myQueryResult.UnformattedData.Rows.Count - 1 Then
						myLastRowReIdentificationNextRowValue = myQueryResult.UnformattedData.Rows(currentCell.RowIndex + 1).Item(myFirstOutputField.AliasName)
					Else
						myLastRowReIdentificationNextRowValue = Nothing
					End If
				End If
			End If
		End If
	End Sub

#End Region

#Region " Properties"

	''' <summary>
	''' Setting a query does not run it; Execute must be called. Setting Nothing also unbinds the
	''' grid.
	''' </summary>
	Public Property QueryDefinition() As ApplicationCreator.AdHocAnalysis.QueryDefinition
		Get
			Return myQuery
		End Get
		Set(ByVal value As ApplicationCreator.AdHocAnalysis.QueryDefinition)
			myQuery = value
			If value Is Nothing Then
				CDataGridView.DataSource = Nothing
			End If
		End Set
	End Property

	''' <summary>
	''' Blocks the calling thread, polling every 100 ms, until the worker's Finally clears
	''' myIsRunning.
	''' </summary>
	Public Sub CancelExecution()
		'Cancels any running query process that is in progress.
		CancelExecutingQuery()

		'Wait for the active execution to end
		While myIsRunning
			Threading.Thread.Sleep(100)
		End While
	End Sub

	''' <summary>
	''' Handed to the worker; without it there are no unformatted rows, so row re-identification and
	''' SelectedDataFieldChangedEventArgs.UnformattedRow are unavailable.
	''' </summary>
	Public Property KeepUnformattedData() As Boolean	 'DEFAULT: False

	''' <summary>
	''' Clears only the field and value; the neighbour values remain, but restoring is skipped
	''' because it needs a non-null value.
	''' </summary>
	Public Sub ResetLastRowReIdentification()
		myLastRowReIdentificationFieldInfo = Nothing
		myLastRowReIdentificationValue = Nothing
	End Sub

	''' <summary>
	''' Unbinds the grid but keeps myQueryResult, so CanCopy still reflects the last run.
	''' </summary>
	Public Sub ResetQueryResults()
		CDataGridView.DataSource = Nothing
	End Sub

	''' <summary>
	''' Starts an asynchronous run and returns True once the worker has started; results arrive
	''' later in RunWorkerCompleted. Returns False when no query is set or FillActualParameters
	''' reports False, in which case nothing runs.
	''' </summary>
	Public Function Execute() As Boolean
		If myQuery IsNot Nothing Then
			Me.CancelExecution()

			'Clone the query in order to avoid edit conflicts with the user
			myExecutedQuery = myQuery.Clone

			If myExecutedQuery.FillActualParameters Then
				CRowCountLabel.Text = "Abfrage wird ausgeführt..."
				CRowCountLabel.Update()
				myLastProgressTime = Now

				' Clearing the result and disabling the grid and browse button keeps browsing and
				' copying off stale data; auto-sizing column 1 reveals the cancel button.
				myQueryResult = Nothing
				CDataGridView.Enabled = False
				CCancelFormatting.Visible = True
				CTableLayoutPanel.ColumnStyles(1).SizeType = SizeType.AutoSize

				CBrowse.Enabled = False

				' RunWorkerAsync throws InvalidOperationException while the worker is still busy;
				' the worker stays busy until its completion has been dispatched on this thread,
				' which DoEvents allows before retrying.
				Do
					Try
						CBackgroundWorker.RunWorkerAsync(New QueryLaunchArguments(myExecutedQuery, KeepUnformattedData))
						OnQueryStarted()

					Catch ex As InvalidOperationException
						'If the background job is still running, then cancel any queued results execution and try again
						myProcessResults = False
						Application.DoEvents()
						Continue Do

					End Try
					Exit Do
				Loop
				Me.Refresh()
				Return True
			End If
		End If

		Return False
	End Function

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
	Private Sub CBackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles CBackgroundWorker.DoWork
		myIsRunning = True

		Try
			Try

				Dim arguments As QueryLaunchArguments = CType(e.Argument, QueryLaunchArguments)

				Dim rowHeight As Integer = VisualStyleForm.ScaleForUser(CDataGridView.RowTemplate.Height) - 5
				If rowHeight < 1 Then
					rowHeight = 1
				End If

				e.Result = arguments.Query.LoadFormattedData(Nothing, arguments.KeepUnformattedData, AllowCustomPrecedingOrderByExpression, rowHeight)
				arguments = Nothing

			Catch ex As Exception
				e.Result = ex

			End Try

		Finally
			' Runs however DoWork ends; CancelExecution waits for myIsRunning to turn False here,
			' and setting myProcessResults lets the completion be processed even after an earlier
			' cancel cleared it.
			myProcessResults = True
			myIsRunning = False

		End Try
	End Sub

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
	Private Sub AdHocAnalysisQueryExecutionControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Try
			Dim optionKey As String = GetOptionKey()
			If optionKey.Length > 0 Then
				Dim autoSizeAlways As Object = Configuration.ConfigurationManager.Item(GetOptionKey(), Configuration.OptionScope.User, False)
				CtlAutoSizeAlways.Checked = True.Equals(autoSizeAlways)
			End If

		Catch ex As Exception
			Utilities.Logging.Log(ex)

		End Try
	End Sub

	''' <summary>
	''' Reports the formatted row count at most once per second and, at those moments only, passes a
	''' pending worker cancellation back through e.Cancel.
	''' </summary>
	Private Sub myExecutedQuery_FormattingProgress(ByVal sender As Object, ByVal e As MiraRex.ApplicationCreator.AdHocAnalysis.QueryDefinition.FormattingProgressEventArgs) Handles myExecutedQuery.FormattingProgress
		If Now - myLastProgressTime >= New TimeSpan(0, 0, 1) Then
			CBackgroundWorker.ReportProgress(0, e.RowCount)
			myLastProgressTime = Now
			e.Cancel = CBackgroundWorker.CancellationPending
		End If
	End Sub

	''' <summary>
	''' UserState carries the row count from FormattingProgress.
	''' </summary>
	Private Sub CBackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles CBackgroundWorker.ProgressChanged
		CRowCountLabel.Text = String.Format("Formatiere Datensatz {0:N0}...", CInt(e.UserState))
	End Sub

	''' <summary>
	''' Runs on the UI thread after DoWork. An exception result is logged and shown; Nothing, or a
	''' result without formatted data, counts as no records. Otherwise the columns are rebuilt if
	''' needed, the data bound and formatted, the row-count label composed and a row reselected. The
	''' UI is restored afterwards on every processed path.
	''' </summary>
	Private Sub CBackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CBackgroundWorker.RunWorkerCompleted
		If myProcessResults Then
			'Retrieve the results
			Dim ex As Exception = TryCast(e.Result, Exception)
			If ex IsNot Nothing Then
				myQueryResult = Nothing
				Utilities.Logging.Log(ex)

				CRowCountLabel.Text = "Es ist ein Fehler aufgetreten."
				System.Windows.Forms.MessageBox.Show(Me, _
					ex.Message, _
					Me.ParentForm.Text, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
			Else
				Dim canceled As Boolean = e.Result Is Nothing
				If canceled Then
					myQueryResult = Nothing
				Else
					myQueryResult = CType(e.Result, ApplicationCreator.AdHocAnalysis.QueryDefinition.FormattedData)
					If myQueryResult Is Nothing OrElse myQueryResult.FormattedData Is Nothing Then
						canceled = True
					End If
				End If

				If canceled Then
					CRowCountLabel.Text = "Keine Datensätze gefunden."
					CDataGridView.DataSource = Nothing
					ResetLastRowReIdentification()
				Else
					Dim outputFields As ApplicationCreator.AdHocAnalysis.OutputFieldCollection = myExecutedQuery.GetOutputFields
					Dim includeStatistics As Boolean = myExecutedQuery.IncludeStatistics
					Dim firstReIdentifyFieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo = outputFields.Where(Function(f) f.UseForRowReIdentification).FirstOrDefault

					'Check if the number of output columns are the same as the previous runs
					'If that is the case, then we don't have to update the column information, as we can continue using the previous columns
					'Additionally, check if the statistic field changed
					If firstReIdentifyFieldInfo Is Nothing OrElse myLastRowReIdentificationFieldInfo Is Nothing OrElse _
							firstReIdentifyFieldInfo.Field IsNot myLastRowReIdentificationFieldInfo.Field Then
						myLastRowReIdentificationValue = Nothing
						myLastRowReIdentificationPreviousRowValue = Nothing
						myLastRowReIdentificationNextRowValue = Nothing
					End If

					' Rebuild when the statistics flag, the field count, any field's identity or
					' its grouping differ; otherwise the existing columns, with the user's widths
					' and order, are reused. Changing only a field's caption or visibility keeps
					' the columns; FormatColumns updates those.
					Dim columnsChanged As Boolean
					If includeStatistics <> myIncludeStatistics Then
						columnsChanged = True
					ElseIf myOutputFields Is Nothing Then
						columnsChanged = True
					ElseIf myOutputFields.Count <> outputFields.Count Then
						columnsChanged = True
					Else
						columnsChanged = False
						For i As Integer = 0 To outputFields.Count - 1
							If myOutputFields(i).Field IsNot outputFields(i).Field OrElse myOutputFields(i).GroupCalculation <> outputFields(i).GroupCalculation Then
								columnsChanged = True
								Exit For
							End If
						Next
					End If

					'generate columns dynamically depending on the query result output fields
					mySkipRowReIdentification = True
					Try
						If columnsChanged Then
							CDataGridView.Columns.Clear()

							Dim startIndex As Integer
							If myExecutedQuery.IncludeStatistics Then
								CDataGridView.Columns.Add(New DataGridViewTextBoxColumn() With
									{
										.Name = "Statistik",
										.HeaderText = "Statistik",
										.DataPropertyName = "Statistik"
									})
								startIndex = 1
							Else
								startIndex = 0
							End If

							For i As Integer = 0 To outputFields.Count - 1
								Dim f As ApplicationCreator.AdHocAnalysis.FieldInfo = outputFields(i)
								' Formatted column i + startIndex supplies the caption, because
								' the statistics column precedes the output fields.
								Dim dc As DataColumn = myQueryResult.FormattedData.Columns(i + startIndex)
								Dim newDGC As DataGridViewColumn

								' Ungrouped bitmap fields get an image column with an empty null
								' image; grouped bitmaps show calculated text.
								If TypeOf f.Field Is ApplicationCreator.FieldTypes.BitmapAttachmentField _
										AndAlso f.GroupCalculation = ApplicationCreator.AdHocAnalysis.FieldInfo.GroupCalculationType.None Then

									newDGC = New DataGridViewImageColumn _
									() With _
											{
												.Name = f.AliasName,
												.HeaderText = dc.Caption,
												.DataPropertyName = f.AliasName,
												.ImageLayout = DataGridViewImageCellLayout.Normal
											}
									With newDGC.DefaultCellStyle
										.NullValue = Nothing
										.Padding = New Padding(1, 0, 1, 0)
										.Alignment = DataGridViewContentAlignment.MiddleCenter
									End With
								Else
									newDGC = New DataGridViewTextBoxColumn() With {.Name = f.AliasName, .HeaderText = dc.Caption, .DataPropertyName = f.AliasName}
								End If

								CDataGridView.Columns.Add(newDGC)
							Next	 'f
						End If

						' Stored before FormatColumns, which reads myOutputFields and
						' myIncludeStatistics.
						myOutputFields = outputFields
						myIncludeStatistics = includeStatistics
						CDataGridView.DataSource = myQueryResult.FormattedData

					Finally
						mySkipRowReIdentification = False

					End Try
					FormatColumns()

					Dim statisticsText As String
					' With a top-N limit of 100, the limit note is added only when 100 or more
					' rows came back; a percent limit is always noted.
					If myQueryResult.RowCount = 1 Then
						statisticsText = "1 Datensatz gefunden"
					Else
						statisticsText = String.Format("{0:N0} Datensätze gefunden", myQueryResult.RowCount)
					End If

					If myExecutedQuery IsNot Nothing AndAlso DisplayMaxRowsSettings Then
						Select Case myExecutedQuery.TopClause
							Case ApplicationCreator.AdHocAnalysis.TopClauseStyle.TopNRows
								If myQueryResult.RowCount >= myExecutedQuery.TopClauseNumber Then
									statisticsText &= String.Format(" (die Abfrage ist auf {0:N0} Datensätze begrenzt)", myExecutedQuery.TopClauseNumber)
								End If
							Case ApplicationCreator.AdHocAnalysis.TopClauseStyle.TopNPercent
								statisticsText &= String.Format(" (die Abfrage ist auf {0:N0} % der Daten begrenzt)", myExecutedQuery.TopClauseNumber)
						End Select
					End If
					statisticsText &= "."
					CRowCountLabel.Text = statisticsText
				End If

				If CtlAutoSizeAlways.Checked Then
					AutoSizeColumns()
				End If

				' WasAborted marks a run stopped during formatting, so the partial count is
				' labelled as aborted.
				If myQueryResult Is Nothing OrElse myQueryResult.WasAborted Then
					CRowCountLabel.Text &= " (Die Abfrage wurde abgebrochen.)"
				End If
			End If

			'Stop the progress notification
			CDataGridView.Enabled = True
			With CTableLayoutPanel.ColumnStyles(1)
				.SizeType = SizeType.Absolute
				.Width = CSng(0)
			End With
			CCancelFormatting.Visible = False
			OnQueryFinished()

			'Select the first usable cell in a row
			If myQueryResult IsNot Nothing AndAlso myQueryResult.RowCount > 0 AndAlso CDataGridView.Rows.Count > 0 Then
				Dim firstIndex As Integer = -1			'Either holds the re-identified row index, or the equal/closest value based on the re-identification value
				Dim previousRowIndex As Integer = -1	'Hold the index of the row that holds the same re-identification value as the previous row, previously selected (only needed when firstIndex = -1)
				Dim nextRowIndex As Integer = -1		'Hold the index of the row that holds the same re-identification value as the next row, previously selected (only needed when firstIndex = -1)

				' Restoring needs a complete, non-aborted result that contains the saved field's
				' column in its unformatted data.
				If myLastRowReIdentificationFieldInfo IsNot Nothing AndAlso myQueryResult.WasAborted = False AndAlso myQueryResult.RowCount > 0 AndAlso myLastRowReIdentificationValue IsNot Nothing Then
					'Check if the identification field exists as a query column
					Dim dataPropertyName As String = myLastRowReIdentificationFieldInfo.AliasName
					If myQueryResult.UnformattedData IsNot Nothing AndAlso myQueryResult.UnformattedData.Columns.Contains(dataPropertyName) Then
						'Try to find a row with the same field value or a suitable replacement
						For i As Integer = 0 To myQueryResult.RowCount - 1
							Dim myNewRowReIdentificationValue As Object = myQueryResult.UnformattedData.Rows(i).Item(dataPropertyName)

							If myLastRowReIdentificationValue.Equals(myNewRowReIdentificationValue) Then
								firstIndex = i
								Exit For

							Else
								If myLastRowReIdentificationPreviousRowValue IsNot Nothing AndAlso myLastRowReIdentificationPreviousRowValue.Equals(myNewRowReIdentificationValue) Then
									previousRowIndex = i
								End If

								If myLastRowReIdentificationNextRowValue IsNot Nothing AndAlso myLastRowReIdentificationNextRowValue.Equals(myNewRowReIdentificationValue) Then
									nextRowIndex = i
								End If
							End If
						Next
					End If
				End If

				'Check if the next row with the most similar identification value was found, but no identicial match
				If firstIndex < 0 Then
					firstIndex = nextRowIndex
				End If

				'Check if the previous row with the most similar identification value was found, but no next row value match
				If firstIndex < 0 Then
					firstIndex = previousRowIndex
				End If

				'Check if no row matched yet, then just select the first one
				If firstIndex < 0 Then
					firstIndex = 0
				End If


				' Setting CurrentCell raises CurrentCellChanged, which refreshes browsing, raises
				' SelectedDataFieldChanged and saves new re-identification values.
				For Each cell As System.Windows.Forms.DataGridViewCell In Me.CDataGridView.Rows(firstIndex).Cells
					If cell.Visible Then
						Me.CDataGridView.CurrentCell = cell
						Exit For
					End If
				Next
			End If
		End If
	End Sub

#Region " CDataGridView Events"

	''' <summary>
	''' Header clicks have negative indexes and are ignored; the event is raised even when Browse
	''' finds nothing to open.
	''' </summary>
	Private Sub CDataGridView_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CDataGridView.CellDoubleClick
		If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
			OnDataDoubleClicked()
			Browse()		'Try to open the record in its context form
		End If
	End Sub

	''' <summary>
	''' Right clicks need browsing or context menus enabled and, in full-row mode, a valid default
	''' field. The clicked cell becomes current first so the menu and the selection refer to it; the
	''' menu opens at the cursor position converted to grid coordinates.
	''' </summary>
	Private Sub CDataGridView_CellMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles CDataGridView.CellMouseDown
		If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 AndAlso e.Button = System.Windows.Forms.MouseButtons.Right _
				AndAlso (EnableBrowsing Or EnableContextMenus) _
				AndAlso (SelectFullRowsOnly = False OrElse GetValidatedFullRowTableGuidField() IsNot Nothing) Then		 'Right mouse button - Offer table-actions to the user
			Dim cell As DataGridViewCell = CDataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex)
			If CDataGridView.CurrentCell IsNot cell Then
				CDataGridView.ClearSelection()
				CDataGridView.CurrentCell = cell
			End If

			OfferTableActions(cell, CDataGridView.PointToClient(System.Windows.Forms.Cursor.Position))
		End If	 'Valid Row/Datacolumn Index
	End Sub

	''' <summary>
	''' Shows a hand cursor over cells Browse could open; skipped during formatting so the wait
	''' cursor stays.
	''' </summary>
	Private Sub CDataGridView_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CDataGridView.CellMouseEnter
		If myIsFormatting = False AndAlso e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
			Dim table As Table = Nothing
			Dim fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo = Nothing
			Dim unformattedRow As DataRow = Nothing
			Dim formattedRow As DataRow = Nothing
			Dim keyValues As KeyValuesByAliasDictionary = Nothing
			Dim key As Guid

			If CanBrowse(CDataGridView.Rows(e.RowIndex).Cells(e.ColumnIndex), table, fieldInfo, unformattedRow, formattedRow, keyValues, key) Then
				CDataGridView.Cursor = Cursors.Hand
			End If
		End If
	End Sub

	Private Sub CDataGridView_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CDataGridView.CellMouseLeave
		If myIsFormatting = False Then
			CDataGridView.Cursor = Cursors.Default
		End If
	End Sub

	Private Sub CDataGridView_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CDataGridView.CurrentCellChanged
		' Raises the selection event before saving the re-identification values of the new current
		' cell.
		EnableDisableBrowsing(True)
		SaveRowReIdentification()
	End Sub

	''' <summary>
	''' Only checked when deciding whether a right click opens the menu.
	''' </summary>
	Public Property EnableContextMenus As Boolean

	''' <summary>
	''' Writes the new column position into the editable query, not the executed clone, so the order
	''' carries into later runs. With statistics shown, a move to DisplayIndex 3 stores DisplayOrder
	''' 2 and raises NewIndex 3; DisplayIndex 0 clamps to 0.
	''' </summary>
	Private Sub CDataGridView_ColumnDisplayIndexChanged(ByVal sender As Object, ByVal e As DataGridViewColumnEventArgs) Handles CDataGridView.ColumnDisplayIndexChanged
		If myQuery IsNot Nothing AndAlso mySkipRowReIdentification = False Then
			Dim outputFields As ApplicationCreator.AdHocAnalysis.OutputFieldCollection = myQuery.GetOutputFields
			Dim fieldInfo As ApplicationCreator.AdHocAnalysis.FieldInfo = outputFields.Item(e.Column.DataPropertyName)

			If fieldInfo IsNot Nothing Then
				Dim displayOrder As Integer = e.Column.DisplayIndex
				If myQuery.IncludeStatistics Then
					If displayOrder >= 1 Then
						displayOrder = displayOrder - 1
					Else
						displayOrder = 0
					End If
				End If

				fieldInfo.DisplayOrder = displayOrder
				OnFieldColumnMoved(New FieldColumnMovedArgs(fieldInfo.Field, e.Column.DisplayIndex))
			End If
		End If
	End Sub

#End Region

#Region " CBrowse"

	Private Sub CBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBrowse.Click
		Browse()
	End Sub

#End Region

#Region " CCancelFormatting"

	Private Sub CCancelFormatting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCancelFormatting.Click
		CancelExecutingQuery()
	End Sub

	Public Sub CancelFormatting()
		Me.CancelExecutingQuery()
	End Sub

	''' <summary>
	''' Stops result processing and asks both the worker and the query to cancel; returns without
	''' waiting, unlike CancelExecution.
	''' </summary>
	Private Sub CancelExecutingQuery()
		myProcessResults = False
		If myIsRunning Then
			CBackgroundWorker.CancelAsync()
		End If
		If myExecutedQuery IsNot Nothing Then
			myExecutedQuery.CancelQueryExecution()
		End If
	End Sub

#End Region

#Region " CtlAutoSizeAlways"

	''' <summary>
	''' Checking resizes immediately and disables the manual button; the choice is saved under the
	''' option key. The grid's AutoSizeColumnsMode is set only by ColumnAutoSizeStyle.
	''' </summary>
	Private Sub CtlAutoSizeAlways_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlAutoSizeAlways.CheckedChanged
		If CtlAutoSizeAlways.Checked Then
			CmdAutoSizeNow.Enabled = False
			AutoSizeColumns()
		Else
			CmdAutoSizeNow.Enabled = True
		End If

		Dim optionKey As String = GetOptionKey()
		If optionKey.Length > 0 Then
			Configuration.ConfigurationManager.Item(optionKey, Configuration.OptionScope.User) = CtlAutoSizeAlways.Checked
		End If
	End Sub

#End Region

#Region " CmdAutoSizeNow"

	Private Sub CmdAutoSizeNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdAutoSizeNow.Click
		AutoSizeColumns()
	End Sub

#End Region

#Region " ColumnAutoSizeStyle"

	''' <summary>
	''' None, AutoSize and Fill map to fixed grid modes; UserDefined follows the auto-size checkbox
	''' and shows the user's controls.
	''' </summary>
	Public Enum AutoSizeStyle
		None
		AutoSize
		Fill
		UserDefined
	End Enum

	Public Property ColumnAutoSizeStyle() As AutoSizeStyle
		Get
			Return myColumnAutoSizeStyle
		End Get
		Set(ByVal value As AutoSizeStyle)
			' Assigning the current value does nothing, so the default UserDefined leaves the
			' grid's initial mode unchanged until another style is set.
			If value = myColumnAutoSizeStyle Then Return

			myColumnAutoSizeStyle = value

			Select Case myColumnAutoSizeStyle
				Case AutoSizeStyle.None
					CDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
				Case AutoSizeStyle.AutoSize
					CDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
				Case AutoSizeStyle.Fill
					CDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
				Case AutoSizeStyle.UserDefined
					If CtlAutoSizeAlways.Checked Then
						CDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
					Else
						CDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
					End If
			End Select

			CtlAutoSizeAlways.Visible = (myColumnAutoSizeStyle = AutoSizeStyle.UserDefined)
			CmdAutoSizeNow.Visible = (myColumnAutoSizeStyle = AutoSizeStyle.UserDefined)

		End Set
	End Property

#End Region

	Public Property EnableBrowsing() As Boolean
		Get
			Return myEnableBrowsing
		End Get

		Set(ByVal value As Boolean)
			myEnableBrowsing = value
			' Refreshes the browse button for the current cell without raising
			' SelectedDataFieldChanged.
			EnableDisableBrowsing(False)
		End Set
	End Property

	Public Property SelectFullRowsOnly() As Boolean
		Get
			' True only for FullRowSelect; every other selection mode reads as False.
			Return CDataGridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect
		End Get

		Set(value As Boolean)
			If value = True Then
				CDataGridView.SelectionMode = DataGridViewSelectionMode.FullRowSelect
			Else
				CDataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect
			End If
		End Set
	End Property

	''' <summary>
	''' Field whose referenced record is browsed or offered actions in full-row mode, whichever
	''' column was clicked.
	''' </summary>
	Public Property SelectFullRowDefaultContextMenuField() As ApplicationCreator.FieldTypes.TableGuidFieldBase

	''' <summary>
	''' Returns the configured field only when the executed query contains it with DisplayValue set;
	''' otherwise Nothing, which blocks right-click menus and browsing in full-row mode.
	''' </summary>
	Private Function GetValidatedFullRowTableGuidField() As ApplicationCreator.FieldTypes.TableGuidFieldBase
		Dim tableGuidField As ApplicationCreator.FieldTypes.TableGuidFieldBase = SelectFullRowDefaultContextMenuField
		If tableGuidField IsNot Nothing Then
			Dim fieldAttributes As ApplicationCreator.AdHocAnalysis.FieldInfo = myExecutedQuery.FindFieldInfo(tableGuidField)

			'Make sure to only return a field if the displayed column is visible in the row setup
			If fieldAttributes IsNot Nothing AndAlso fieldAttributes.DisplayValue Then
				Return tableGuidField
			End If
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Adds the row-limit note to the row-count label when set.
	''' </summary>
	Public Property DisplayMaxRowsSettings As Boolean = False

	''' <summary>
	''' Read by DoWork on the worker thread and passed to LoadFormattedData.
	''' </summary>
	Public Property AllowCustomPrecedingOrderByExpression As Boolean

	Public ReadOnly Property CanCopy() As Boolean
		Get
			Return myQueryResult IsNot Nothing AndAlso myQueryResult.RowCount > 0
		End Get
	End Property

	''' <summary>
	''' With fewer than two cells selected the user chooses: Yes copies the whole grid, No copies
	''' the current selection, Cancel copies nothing. A Nothing clipboard content only beeps.
	''' </summary>
	Public Sub CopyToClipboard()
		If Me.CanCopy Then
			If CDataGridView.SelectedCells.Count < 2 Then
				Select Case MessageBox.Show(Me, _
					"Sie haben weniger als zwei Zellen markiert. Möchten Sie die vollständige Ergebnistabelle kopieren?", _
					Me.ParentForm.Text, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
					Case Windows.Forms.DialogResult.Yes
						CDataGridView.SelectAll()
					Case Windows.Forms.DialogResult.No
						'Do nothing
					Case Windows.Forms.DialogResult.Cancel
						Return
				End Select
			End If

			Me.ParentForm.Cursor = Cursors.WaitCursor
			Try
				Dim temp As DataObject = CDataGridView.GetClipboardContent
				If temp Is Nothing Then
					Beep()
				Else
					Clipboard.SetDataObject(temp)
				End If
			Finally
				Me.ParentForm.Cursor = Cursors.Default

			End Try
		End If
	End Sub

	Private Sub myExecutedQuery_QueryRuntimeParameters(sender As Object, e As ApplicationCreator.AdHocAnalysis.QueryRuntimeParameterValuesEventArgs) Handles myExecutedQuery.QueryRuntimeParameterValues
		' A completed wizard lets the query run with the entered values; closing it without
		' completing cancels the run.
		If WizardDialog.InvokeWizard(Me, New AdHocAnalysisRuntimeParameterQueryWizard(e.RuntimeParameterValues)) Then
			e.Cancel = False
		Else
			e.Cancel = True
		End If
	End Sub

#End Region

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call.

	End Sub

	Public Sub SelectNextRow()
		' Row navigation is delegated to the grid's own key and row helpers.
		CDataGridView.PressDownKey()

	End Sub

	Public Sub SelectPreviousRow()
		CDataGridView.PressUpKey()

	End Sub

	Public Sub SelectFirstRow()
		CDataGridView.GoToFirstRow()

	End Sub

	Public Sub SelectLastRow()
		CDataGridView.GoToLastRow()

	End Sub

End Class
