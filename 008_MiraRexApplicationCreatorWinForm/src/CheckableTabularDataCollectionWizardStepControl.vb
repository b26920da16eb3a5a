' Shows the wizard step's data items in a grid and lets the user mark them, either with a Boolean
' check column or, when the step's hint asks for it, by selecting whole rows. Setting WizardStep
' calls SetupGrid, which builds a DataTable whose columns match the step's column fields, fills it
' through AddDataItem and binds it through CBindingSource; CompleteInitialization then applies the
' initial selection. All check changes go through SetChecked, which writes Checked onto the item
' found through the row-to-item dictionary and refreshes the count label. Filter text and the
' only-active box rebuild the binding source filter, directly or after a timer tick for large
' data. Two flags stop grid events from feeding back into SetChecked while the code itself changes
' rows.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.ApplicationCreator.WinForms.DataControls

''' <summary>
''' Die Columns die über Name abrufbar sein sollen müssen für die Filter verwendung am Anfang definiert werden.
''' Anmerkung: myDataTable.Columns.Add(Name, typeof(Typ)) FilterDataValue weil ColumnHeaderText dupliziert sein kann.
''' </summary>
''' <remarks></remarks>
Public Class CheckableTabularDataCollectionWizardStepControl
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Column name used both in the DataTable and for grid cell lookups in CFilterText_KeyDown and
    ''' CGrid_CellValueChanged, so in check-column mode the grid needs a column of this name; in
    ''' whole-row mode neither the table column nor the grid column exists.
    ''' </summary>
    Private Const CheckedColumnName As String = "Checked"

#End Region

    ''' <summary>
    ''' Declared WithEvents so the step's field, error, warning and data-added events reach the
    ''' handlers below.
    ''' </summary>
    Private WithEvents myWizardStep As CheckableTabularDataCollectionWizardStep
    
    ''' <summary>
    ''' Dieser Wert gibt an ob der Handler beim Aufruf von der Methode CGrid_CellValueChanged aufgerufen werden soll.
    ''' Damit soll verhinder werden, dass es zu einem Event Loop kommt.
    ''' </summary>
    ''' <remarks></remarks>
    Private myEnableCellValueChangedHandler As Boolean

    ''' <summary>
    ''' Dieser Wert gibt an ob der Handler beim Aufruf von der Methode CGrid_RowStateChanget aufgerufen werden soll.
    ''' Damit soll verhinder werden, dass es zu einem Event Loop kommt.
    ''' </summary>
    ''' <remarks></remarks>
    Private myEnableRowStateChangedHandler As Boolean

    ''' <summary>
    ''' Gibt an ob mittels so genanntem FullRowSelect selektiert werden kann.
    ''' Dies bedeutet das nur ganze Datensätze selektiert werden können.
    ''' </summary>
    ''' <remarks></remarks>
    Private myUseWholeSelectedRows As Boolean

    ''' <summary>
    ''' Wird verwendet um einmal den Handler CFilterText_KeyPress zu unterdrücken bsp nach
    ''' der Tastekombination CTRL + SPACE
    ''' </summary>
    ''' <remarks></remarks>
    Private myIgnoreNextBlankKeyPress As Boolean

    ''' <summary>
    ''' In whole-row mode, AddDataItem collects the checked items here during SetupGrid;
    ''' CompleteInitialization selects their rows and then sets the field to Nothing, so entries
    ''' added later are not queued.
    ''' </summary>
    Private myItemsToSelect As New HashSet(Of CheckableTabularDataBase)

    ''' <summary>
    ''' Columns are named by field.Name rather than header text, because filter expressions and
    ''' DataPropertyName refer to columns by that name.
    ''' </summary>
    Private myDataTable As DataTable
    ''' <summary>
    ''' Links each table row to the data item it was built from; every lookup from a grid row goes
    ''' through DataRowView.Row into this map.
    ''' </summary>
    Private myWizardDataItemByTableRow As New Dictionary(Of DataRow, CheckableTabularDataBase)
    ''' <summary>
    ''' Height limit passed to GetBitmap, computed once in SetupGrid before any row is added.
    ''' </summary>
    Private myMaxBitmapHeight As Integer

    Private Sub myWizardStep_EnableFields(ByVal sender As Object, ByVal e As IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs) Handles myWizardStep.EnableFields
        CAdditionalDataFieldEntry.EntryControl(e.Field).Enabled = e.Enable
    End Sub
    ''' <summary>
    ''' Messages without a field are not shown anywhere by this control.
    ''' </summary>
    Private Sub myWizardStep_ErrorMessage(ByVal sender As Object, ByVal e As MiraRex.ApplicationCreator.Wizards.ErrorMessageEventArgs) Handles myWizardStep.ErrorMessage
        If e.Field IsNot Nothing Then
            CAdditionalDataFieldEntry.ShowError(e.Field, e.Message)
        End If
    End Sub
    Private Sub myWizardStep_ResetErrors(ByVal sender As Object, ByVal e As System.EventArgs) Handles myWizardStep.ResetErrors
        CAdditionalDataFieldEntry.ResetErrors()
    End Sub
    ''' <summary>
    ''' Warnings are displayed through the same ShowError call as errors.
    ''' </summary>
    Private Sub myWizardStep_WarningMessage(ByVal sender As Object, ByVal e As MiraRex.ApplicationCreator.Wizards.WarningMessageEventArgs) Handles myWizardStep.WarningMessage
        If e.Field IsNot Nothing Then
            CAdditionalDataFieldEntry.ShowError(e.Field, e.Message)
        End If
    End Sub
    Private Sub myWizardStep_SetFieldFocus(ByVal sender As Object, ByVal e As IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs) Handles myWizardStep.SetFieldFocus
        CAdditionalDataFieldEntry.EntryControl(e.Field).Focus()
    End Sub

    ''' <summary>
    ''' Fügt ein zu selectierendes Item ein, welches beim Laden selektiert wird
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddDataItem(ByVal item As CheckableTabularDataBase)
        ' The row takes the schema built in SetupGrid, so myDataTable must exist before this is
        ' called.
        Dim row As DataRow = myDataTable.NewRow

        ' In whole-row mode there is no Checked column; the item's state is shown later as a row
        ' selection instead.
        If Not myUseWholeSelectedRows Then
            row(CheckedColumnName) = item.Checked
        End If

        ' The null check matters after CompleteInitialization, which sets the set to Nothing;
        ' entries added from then on are not queued.
        If myUseWholeSelectedRows AndAlso item.Checked AndAlso Me.myItemsToSelect IsNot Nothing Then
            Me.myItemsToSelect.Add(item)
        End If

        For i As Integer = 0 To myWizardStep.ColumnFields.Count - 1
            Dim field As Field = myWizardStep.ColumnFields(i)
            ' The index i is passed along with the field, so GetColumnData sees the field's
            ' position in ColumnFields.
            Dim value As Object = item.GetColumnData(i, field)

            ' Hidden fields store DBNull, so their column stays empty and a LIKE filter term never
            ' matches through them.
            If field.UserInterface = Field.UserInterfaceOption.Hidden Then
                value = System.DBNull.Value
            ElseIf TypeOf field Is BitmapAttachmentField Then
                If value Is Nothing Then
                    value = System.DBNull.Value
                Else
                    value = GetBitmap(CType(field, BitmapAttachmentField), value, myMaxBitmapHeight)
                End If
            Else
                ' Non-bitmap values go through the field's own formatting before being stored in
                ' the text column.
                value = field.FormatValue(value)
            End If

            row(field.Name) = value
        Next

        ' The mapping is registered before the row enters the table, so a grid handler that looks
        ' up the new row while Rows.Add runs already finds its item.
        myWizardDataItemByTableRow.Add(row, item)
        myDataTable.Rows.Add(row)
    End Sub

    Private Sub SetupGrid()
        Dim hint As CheckableTabularDataCollectionWizardStepHint = Me.myWizardStep.Hints.FindFirst(Of CheckableTabularDataCollectionWizardStepHint)()

        ' Whole-row mode only applies when a hint is present and its style is SelectedWholeRows;
        ' without a hint the check column is used.
        myUseWholeSelectedRows = (hint IsNot Nothing AndAlso hint.Style = CheckableTabularDataCollectionWizardStepStyle.SelectedWholeRows)

        ' Clearing the columns removes the designer's check column; the only-active box is hidden
        ' because its filter needs the Checked column, which is not created in this mode.
        If myUseWholeSelectedRows Then
            ' Spalte check ausschalten
            CGrid.Columns.Clear()
            CGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            CFilterOnlyActive.Visible = False

            With CTablePanel.ColumnStyles(CTablePanel.ColumnCount - 1)
                .SizeType = SizeType.Absolute
                .Width = 0
            End With
        End If

        ' Example: MaximalCount 1 gives single selection, MaximalCount 5 allows several rows to be
        ' selected.
        If myWizardStep.MaximalCount > 1 Then
            CGrid.MultiSelect = True
        Else
            CGrid.MultiSelect = False
        End If

        Dim column As DataGridViewColumn

        ' A new table is built each time, and its columns are added in the same field order as the
        ' grid columns.
        myDataTable = New System.Data.DataTable()

        If Not myUseWholeSelectedRows Then
            myDataTable.Columns.Add(CheckedColumnName, GetType(Boolean))
        End If

        For Each field As Field In Me.myWizardStep.ColumnFields
            If TypeOf field Is BitmapAttachmentField Then
                column = New DataGridViewImageColumn()
                DirectCast(column, DataGridViewImageColumn).ImageLayout = DataGridViewImageCellLayout.Normal
            Else
                column = New DataGridViewTextBoxColumn()
            End If

            With column
                .AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
                .HeaderText = field.FriendlyName
                .ReadOnly = True
                If Me.myWizardStep.AllowSortingOnEveryColumn Then
                    .SortMode = DataGridViewColumnSortMode.Automatic
                Else
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End If
                ' Hidden fields still get a grid column and a table column, only not shown, so the
                ' table keeps one column per field.
                .Visible = (field.UserInterface <> Field.UserInterfaceOption.Hidden)

                With .DefaultCellStyle
                    If TypeOf field Is BitmapAttachmentField Then
                        ' A Nothing NullValue makes DBNull image cells stay blank instead of
                        ' showing the grid's default placeholder image.
                        .NullValue = Nothing
                        .Padding = New Padding(1)
                        .Alignment = DataGridViewContentAlignment.MiddleCenter

                        column.HeaderCell.Style = New DataGridViewCellStyle() With {.Alignment = DataGridViewContentAlignment.TopCenter}
                    Else
                        ' Alignments other than these three keep the cell style's default
                        ' alignment.
                        Select Case field.Alignment
                            Case FieldAlignment.Left
                                .Alignment = DataGridViewContentAlignment.TopLeft
                            Case FieldAlignment.Center
                                .Alignment = DataGridViewContentAlignment.TopCenter
                            Case FieldAlignment.Right
                                .Alignment = DataGridViewContentAlignment.TopRight
                        End Select
                    End If
                End With

                .DataPropertyName = field.Name
            End With

            CGrid.Columns.Add(column)

            If TypeOf field Is BitmapAttachmentField Then
                ' Bitmap fields get a Bitmap column because GetBitmap stores the image content
                ' itself; all other fields hold text.
                myDataTable.Columns.Add(field.Name, GetType(Bitmap))
            Else
                myDataTable.Columns.Add(field.Name, GetType(String))
            End If

        Next

        ' Example: a scaled row template height of 22 gives images at most 17 pixels high; a
        ' scaled height of 5 or less is clamped to 1.
        myMaxBitmapHeight = VisualStyleForm.ScaleForUser(CGrid.RowTemplate.Height) - 5
        If myMaxBitmapHeight < 1 Then myMaxBitmapHeight = 1

        ' Rows are filled before the table is bound, so the grid is not updated row by row.
        For Each value As CheckableTabularDataBase In myWizardStep.Data
            AddDataItem(value)
        Next

        CBindingSource.DataSource = myDataTable
        ' Both handlers stay off until filling and binding are done, so building the grid cannot
        ' call SetChecked.
        myEnableCellValueChangedHandler = True
        myEnableRowStateChangedHandler = True
    End Sub

    ''' <summary>
    ''' Convertiert ein Objekt zu einer Bitmap
    ''' Wird für die direkte Anzeige der Bilder in einem DataGridView benötigt
    ''' </summary>
    ''' <param name="field"></param>
    ''' <param name="maxBitmapHeight"></param>
    ''' <returns>Gibt System.DbNull zurück wenn value nicht konvertiert werden kann</returns>
    ''' <remarks></remarks>
    Private Function GetBitmap(ByVal field As BitmapAttachmentField, ByVal value As Object, ByVal maxBitmapHeight As Integer) As Object
        ' Three input forms are accepted: an attachment value as it is, a raw Bitmap wrapped in a
        ' new attachment value, or a byte array deserialized into one; any other type returns
        ' DBNull.
        If Not value Is Nothing AndAlso Not Convert.IsDBNull(value) Then
            Dim attachmentValue As BitmapAttachmentValue = Nothing

            If TypeOf value Is BitmapAttachmentValue Then
                attachmentValue = TryCast(value, BitmapAttachmentValue)
            ElseIf TypeOf value Is Bitmap Then
                attachmentValue = field.CreateAttachmentValue

                With attachmentValue
                    .Content = TryCast(value, Bitmap)
                    .ContentDate = DateTime.Now
                    ' A wrapped raw Bitmap is given the current time and a jpg extension as its
                    ' metadata.
                    .ExtensionWithoutDot = "jpg"
                End With
            ElseIf TypeOf value Is Byte() Then
                attachmentValue = field.CreateAttachmentValue
                attachmentValue.Deserialize(value)
            End If

            If Not attachmentValue Is Nothing AndAlso Not attachmentValue.IsNull Then
                ' The image is scaled to the field's maximum width and the row-derived height
                ' before its content goes into the Bitmap column.
                attachmentValue.ScaleBitmap(field.MaxBitmapWidth, maxBitmapHeight)
                Return attachmentValue.Content
            End If
        End If

        Return System.DBNull.Value
    End Function

    Public Overrides Sub CompleteInitialization()
        Dim rowToFocus As DataGridViewRow = Nothing

        ' The set only has entries in whole-row mode, so in check-column mode this block is
        ' skipped.
        If myItemsToSelect.Count > 0 Then
            CGrid.ClearSelection()

            ' Only the first matching row in grid order is remembered as the row to focus.
            Dim setRow As Boolean = True

            For Each row As DataGridViewRow In CGrid.Rows
                If myItemsToSelect.Contains(GetWizardDataItemByDataGridViewRow(row)) Then
                    SetChecked(row, True)

                    If setRow Then
                        rowToFocus = row
                        setRow = False
                    End If
                End If
            Next

        End If

        If myUseWholeSelectedRows AndAlso CGrid.Rows.Count > 0 Then
            ' Example: MinimalCount 1 and no item checked at load, so row 0 becomes selected and
            ' checked.
            If rowToFocus Is Nothing AndAlso Me.myWizardStep.MinimalCount > 0 Then
                rowToFocus = CGrid.Rows(0)
            End If

            If rowToFocus IsNot Nothing Then
                SetChecked(rowToFocus, True)
                ' The current cell is set to the first visible cell, because hidden field columns
                ' cannot take the current cell.
                CGrid.CurrentCell = (From cell As DataGridViewCell In rowToFocus.Cells Where cell.Visible).FirstOrDefault()
            End If
        End If

        ' From here on AddDataItem stops collecting items, and this method relies on running once
        ' per SetupGrid.
        myItemsToSelect = Nothing

        CountRowsSelected()
    End Sub

    Private Sub SetupFilter()
        ' With more than 100 items, toggling Enabled restarts the timer, so a run of quick edits
        ' produces a single Filter call after the last one.
        If Me.myWizardStep.Data.Count > 100 Then
            CTimer.Enabled = False
            CTimer.Enabled = True
        Else
            Filter()
        End If
    End Sub

    Private Sub Filter()
        Dim filterOnlyActive As Boolean = CFilterOnlyActive.Checked
        ' Example: the text "  ab o'k ab" is trimmed, uppercased and split, empty and duplicate
        ' parts are dropped, and the result is " LIKE '*AB*'" and " LIKE '*O''K*'", with the quote
        ' doubled for DataView expression syntax.
        Dim filterTexts As List(Of String) = CFilterText.DatabaseValue.ToString().Trim().ToUpper().Split(" "c).Where(Function(text) text.Length > 0).Distinct().Select(Function(text) " LIKE '*" & text.Replace("'", "''") & "*'").ToList()
        ' Terms are ANDed together while each term is ORed over the columns, so every word must
        ' occur in at least one text column of a row.
        Dim filterExpression As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)

        If filterOnlyActive Then
            ' Only meaningful in check-column mode, where the Checked column exists; the box is
            ' hidden in whole-row mode.
            filterExpression.AddExpression(Me.CheckedColumnName & "=True")
        End If

        For Each filterText As String In filterTexts
            Dim cb As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)

            For Each field As Field In Me.myWizardStep.ColumnFields
                ' Bitmap columns are never part of a text search.
                If Not TypeOf field Is BitmapAttachmentField Then
                    cb.AddExpression(field.Name & filterText)
                End If
            Next

            ' If every column is a bitmap, the term adds no condition.
            If cb.HasCondition Then
                filterExpression.AddExpression(cb.ToString())
            End If
        Next

        ' Changing the filter rebuilds the visible rows and their selection, and those row state
        ' changes must not uncheck items.
        myEnableRowStateChangedHandler = False

        Try
            CBindingSource.Filter = filterExpression.ToString()

            ' In whole-row mode with a required minimum, the first row left after filtering
            ' becomes the only checked item in the whole data set, including rows the filter
            ' hides.
            If myUseWholeSelectedRows AndAlso Me.myWizardStep.MinimalCount > 0 AndAlso CGrid.Rows.Count > 0 Then
                Dim rowToFocus = CGrid.Rows(0)
                Dim itemToCheck As CheckableTabularDataBase = GetWizardDataItemByDataGridViewRow(rowToFocus)

                For Each value As CheckableTabularDataBase In Me.myWizardStep.Data
                    If value IsNot itemToCheck AndAlso value.Checked Then value.Checked = False
                Next

                SetChecked(rowToFocus, True)
            End If
        Finally
            ' Restored in Finally, so an invalid filter expression cannot leave the selection
            ' handler switched off.
            myEnableRowStateChangedHandler = True
        End Try

    End Sub

    Private Function GetWizardDataItemByDataGridViewRow(ByVal row As DataGridViewRow) As CheckableTabularDataBase
        ' The row must be bound to a DataRowView whose row is in the map; otherwise the dictionary
        ' indexer throws.
        Return myWizardDataItemByTableRow(DirectCast(row.DataBoundItem, DataRowView).Row)
    End Function

    Private Shared Function GetDataRowByDataGridViewRow(ByVal dataGridViewRow As DataGridViewRow) As DataRow
        Return DirectCast(dataGridViewRow.DataBoundItem, DataRowView).Row
    End Function

    Private Sub SetChecked(ByVal dataGridViewRow As DataGridViewRow, ByVal isChecked As Boolean)
        ' Rows with a negative index, such as unshared or removed rows, are skipped, but the count
        ' below is still refreshed.
        If dataGridViewRow.Index >= 0 Then
            Dim row As DataRow = GetDataRowByDataGridViewRow(dataGridViewRow)
            myWizardDataItemByTableRow(row).Checked = isChecked

            If myUseWholeSelectedRows Then
                ' Setting Selected raises RowStateChanged, which calls back into this method with
                ' the same value when that handler is enabled.
                dataGridViewRow.Selected = isChecked

                ' With single choice, moving the current cell keeps the grid's keyboard position
                ' on the chosen row.
                If isChecked AndAlso Me.myWizardStep.MaximalCount <= 1 Then
                    CGrid.CurrentCell = (From cell As DataGridViewCell In dataGridViewRow.Cells Where cell.Visible).FirstOrDefault()
                End If
            Else
                ' Writing the table cell updates the bound check box, so the item and the grid
                ' show the same state.
                row(CheckedColumnName) = isChecked
            End If
        End If

        ' The label is recounted on every call, which also keeps it right after bulk changes in
        ' CheckAll.
        CountRowsSelected()
    End Sub

    Private Sub CheckAll(ByVal check As Boolean)
        Try
            If Me.ParentForm IsNot Nothing Then Me.ParentForm.Cursor = Cursors.WaitCursor
            ' Auto-sizing is switched off during the bulk change so column widths are not
            ' recalculated for every row, and it is restored in Finally.
            CGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

            For Each column As DataGridViewColumn In CGrid.Columns
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            Next

            ' The rows are copied to an array first, because with the only-active filter set,
            ' unchecking a row removes it from the grid while the loop runs.
            For Each row As DataGridViewRow In CGrid.Rows.Cast(Of Object).ToArray()
                SetChecked(row, check)
            Next
        Finally
            CGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            For Each column As DataGridViewColumn In CGrid.Columns
                column.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Next

            If Me.ParentForm IsNot Nothing Then Me.ParentForm.Cursor = Cursors.Default
            ' Focus moves to the label once the bulk change is done.
            CFilterLabel.Focus()
        End Try
    End Sub

    Private Sub CountRowsSelected()
        Dim noElementsSelected As Integer = 0

        ' Counts across all data items, not only the rows the filter shows; example: "3 von 120
        ' Elementen gewählt".
        For Each data As CheckableTabularDataBase In Me.myWizardStep.Data
            If data.Checked Then noElementsSelected += 1
        Next

        CCheckedCount.Text = String.Format("{0:N0} von {1:N0} Elementen gewählt", noElementsSelected, Me.myWizardStep.Data.Count)
    End Sub

    Private Sub CFilterText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CFilterText.KeyDown
        If Not e.Shift AndAlso Not e.Alt Then
            ' Ctrl+Space toggles the single selected row's check box in check-column mode and sets
            ' a flag so the space it would type is not added to the filter text; the key counts as
            ' handled even when nothing is toggled.
            If e.Control AndAlso e.KeyCode = Keys.Space Then
                If CGrid.SelectedRows.Count = 1 AndAlso Not myUseWholeSelectedRows Then
                    With CGrid.SelectedRows(0)
                        SetChecked(CGrid.SelectedRows(0), Not DirectCast(.Cells(CheckedColumnName).Value, Boolean))
                    End With

                    myIgnoreNextBlankKeyPress = True
                End If

                e.Handled = True
            Else
                Dim newRowIndex As Integer = -1
                Dim handled As Boolean = True
                Dim moveDown As Boolean

                ' Up and Down move the grid selection while focus stays in the filter box,
                ' skipping rows the filter has hidden.
                If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
                    ' With no selection the move starts at row 0; with several rows selected
                    ' newRowIndex stays -1, and the fallback below picks the first visible row.
                    If CGrid.SelectedRows.Count = 0 Then
                        newRowIndex = 0
                        moveDown = False
                    ElseIf CGrid.SelectedRows.Count = 1 AndAlso CGrid.SelectedRows(0).Visible Then
                        newRowIndex = CGrid.SelectedRows(0).Index

                        If e.KeyCode = Keys.Down Then
                            Do
                                newRowIndex += 1
                            Loop While newRowIndex < CGrid.Rows.Count AndAlso Not CGrid.Rows(newRowIndex).Visible
                            moveDown = True
                        Else
                            Do
                                newRowIndex -= 1
                            Loop While newRowIndex >= 0 AndAlso Not CGrid.Rows(newRowIndex).Visible
                            moveDown = False
                        End If
                    End If
                ElseIf e.Control Then
                    ' Ctrl+PageDown goes to the last row and Ctrl+PageUp to the first; the
                    ' visibility fallback below adjusts them.
                    If e.KeyCode = Keys.Next Then
                        newRowIndex = CGrid.Rows.Count - 1
                        moveDown = True
                    ElseIf e.KeyCode = Keys.Prior Then
                        newRowIndex = 0
                        moveDown = False
                    Else
                        handled = False
                    End If
                Else
                    handled = False
                End If

                e.Handled = handled

                If handled Then
                    ' Example: pressing Down on the last visible row runs past the end, so the
                    ' last visible row is chosen again; when no row is visible nothing is
                    ' selected.
                    If newRowIndex < 0 OrElse Not newRowIndex < CGrid.Rows.Count OrElse Not CGrid.Rows(newRowIndex).Visible Then
                        Dim nextRow As DataGridViewRow

                        If moveDown Then
                            nextRow = CGrid.Rows.Cast(Of DataGridViewRow)().Where(Function(row) row.Visible).LastOrDefault()
                        Else
                            nextRow = CGrid.Rows.Cast(Of DataGridViewRow)().Where(Function(row) row.Visible).FirstOrDefault()
                        End If

                        If nextRow Is Nothing Then
                            handled = False
                        Else
                            newRowIndex = nextRow.Index
                        End If
                    End If
                End If

                ' Final range and visibility check before the selection changes, since the
                ' fallback may not have found a row.
                If handled AndAlso newRowIndex >= 0 AndAlso newRowIndex < CGrid.Rows.Count AndAlso CGrid.Rows(newRowIndex).Visible Then
                    CGrid.ClearSelection()

                    Dim nextRow As DataGridViewRow = CGrid.Rows(newRowIndex)
                    nextRow.Selected = True
                    CGrid.CurrentCell = (From cell As DataGridViewCell In nextRow.Cells Where cell.Visible).FirstOrDefault()
                End If
            End If
        End If
    End Sub

    Private Sub CFilterText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CFilterText.KeyPress
        ' Only one space is swallowed, and only right after Ctrl+Space set the flag.
        If myIgnoreNextBlankKeyPress AndAlso e.KeyChar = " "c Then
            e.Handled = True
            myIgnoreNextBlankKeyPress = False
        End If
    End Sub

    Private Sub CFilterText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CFilterText.ContentChanged
        SetupFilter()
    End Sub

    Private Sub CClearFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CClearFilter.Click
        ' Clearing the text also returns focus to the filter box so the user can type again at
        ' once.
        CFilterText.DatabaseValue = System.DBNull.Value
        CFilterText.Focus()
    End Sub

    Private Sub CFilterOnlyActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CFilterOnlyActive.CheckedChanged
        SetupFilter()
    End Sub

    Private Sub CGrid_CellValueChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles CGrid.CellValueChanged
        ' Column 0 is treated as the check column; the flag keeps this off until SetupGrid has
        ' finished, and a non-True value such as DBNull counts as unchecked.
        If myEnableCellValueChangedHandler AndAlso e.ColumnIndex = 0 AndAlso Not myUseWholeSelectedRows Then
            ' Change Selected Value
            SetChecked(CGrid.Rows(e.RowIndex), CGrid.Rows(e.RowIndex).Cells(CheckedColumnName).Value.Equals(True))
        End If
    End Sub

    Private Sub CGrid_RowStateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowStateChangedEventArgs) Handles CGrid.RowStateChanged
        ' Only a change of the Selected bit counts, and only in whole-row mode, so each item's
        ' Checked follows its row's selection.
        If (e.StateChanged And DataGridViewElementStates.Selected) <> 0 AndAlso myEnableRowStateChangedHandler AndAlso myUseWholeSelectedRows Then
            SetChecked(e.Row, e.Row.Selected)
        End If
    End Sub
    Private Sub CGrid_CurrentCellDirtyStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CGrid.CurrentCellDirtyStateChanged
        ' Committing at once makes a check box click raise CellValueChanged right away rather than
        ' when the cell is left.
        If CGrid.IsCurrentCellDirty AndAlso Not myUseWholeSelectedRows Then
            ' Commits the current cell's value to the underlying datasource.
            CGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    Private Sub CGrid_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles CGrid.KeyDown
        ' Return zum Ok Button weiterschalten
        If e.KeyCode = Keys.Enter Then
            Dim ownerForm As Form = Me.FindForm

            If ownerForm IsNot Nothing Then
                Dim defaultButton As IButtonControl = ownerForm.AcceptButton

                If defaultButton IsNot Nothing Then
                    e.SuppressKeyPress = True
                    defaultButton.PerformClick()
                End If
            End If
        End If
    End Sub

    Private Sub CCheckAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCheckAll.Click
        CheckAll(True)
    End Sub

    Private Sub CCheckNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCheckNone.Click
        CheckAll(False)
    End Sub

    Private Sub CTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CTimer.Tick
        ' The timer works one-shot and is restarted by SetupFilter.
        CTimer.Enabled = False
        Filter()
    End Sub

    Public Overrides Property WizardStep() As WizardStepBase
        Get
            Return Me.myWizardStep
        End Get
        Set(ByVal value As WizardStepBase)
            ' The cast throws if the step has another type; the setup below runs only for a
            ' non-null step.
            Me.myWizardStep = DirectCast(value, CheckableTabularDataCollectionWizardStep)

            If Me.myWizardStep IsNot Nothing Then
                If Me.myWizardStep.Description.Length = 0 Then
                    Me.CDescription.Visible = False
                Else
                    Me.CDescription.Text = Me.myWizardStep.Description
                End If

                ' The button panel is hidden when exactly one item must be chosen.
                If Me.myWizardStep.MinimalCount = 1 AndAlso Me.myWizardStep.MaximalCount = 1 Then
                    Me.CtlButtonFlowLayoutPanel.Visible = False
                End If

                ' The grid is built before the additional fields are set up and the control is
                ' scaled.
                SetupGrid()

                FieldValuePairWizardStepControl.InitializeFieldEntry(Me.myWizardStep.AdditionalFieldData, Me.CAdditionalDataFieldEntry, Me.myWizardStep.AllAdditionalFieldsEditable)

                VisualStyleForm.ScaleControlToScaleFactor(Me)
            End If
        End Set
    End Property

    Private Sub CGrid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CGrid.SelectionChanged
        ' Reports the items of all selected rows to the step, using the same row-to-item map.
        Me.myWizardStep.RaiseDataSelectionChanged((From row As DataGridViewRow In CGrid.SelectedRows Select GetWizardDataItemByDataGridViewRow(row)).ToArray())
    End Sub

    Private Sub myWizardStep_UnderlyingDataEntryAdded(ByVal sender As Object, ByVal e As CheckableTabularDataCollectionWizardStep.UnderlyingDataEntryAddedEventArgs) Handles myWizardStep.UnderlyingDataEntryAdded
        If e.NewEntry IsNot Nothing Then
            ' The new entry is appended to the bound table, found again in the grid by reference
            ' and made the only selected row.
            AddDataItem(e.NewEntry)
            Dim newRow As DataGridViewRow = CGrid.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(row) GetWizardDataItemByDataGridViewRow(row) Is e.NewEntry)

            If newRow IsNot Nothing Then
                CGrid.ClearSelection()
                newRow.Selected = True
            End If
        End If

        ' Focus is moved on the next idle pass, after the current event processing has finished.
        AddHandler Application.Idle, AddressOf ApplicationIdleHandlerToSetFocusOnFilterField
    End Sub

    Private Sub ApplicationIdleHandlerToSetFocusOnFilterField(ByVal sender As Object, ByVal e As EventArgs)
        ' The handler removes itself first, so it runs once per added entry.
        RemoveHandler Application.Idle, AddressOf ApplicationIdleHandlerToSetFocusOnFilterField
        Me.CFilterText.Focus()
    End Sub

End Class
