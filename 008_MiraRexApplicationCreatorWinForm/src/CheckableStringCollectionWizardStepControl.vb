''' <summary>
''' Shows the wizard step's Data as a checkable grid of text entries, with a text filter, an "only
''' checked" filter and extra field entries below. Filter() stores the checkbox state and the search
''' words in fields, then rebinds the grid through a FilteringEnumerable whose predicate,
''' Filter(item), reads those fields. Changes to the filter run it at once for up to 100 entries;
''' for larger lists they restart CTimer, whose Tick runs it later. Keys typed in the filter box
''' move the grid selection or toggle a row. Events from the step drive the extra field controls.
''' The WizardStep property must be set before any handler runs, since every handler reads
''' myWizardStep.
''' </summary>
Public Class CheckableStringCollectionWizardStepControl
    Inherits WizardStepControlWithShortcutGeneratorBase

#Region "Field Declarations"
    Private WithEvents myWizardStep As Wizards.CheckableStringCollectionWizardStep
    ''' <summary>
    ''' Set when Ctrl+Space toggles a row, so that the space character which follows in KeyPress is
    ''' not typed into the filter box.
    ''' </summary>
    Private myIgnoreNextBlankKeyPress As Boolean
    ''' <summary>
    ''' Snapshot of the "only checked" box, taken in Filter() and read by the predicate for each
    ''' item.
    ''' </summary>
    Private myOnlyActive As Boolean
    ''' <summary>
    ''' Upper-cased, distinct, non-empty search words. While the list is empty, the word test lets
    ''' every item pass.
    ''' </summary>
    Private myFilterWords As New List(Of String)
#End Region


#Region "Control Creation and Disposal"

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

    End Sub

#End Region


#Region "'WizardStep' Property"

#Region "Property Getter / Setter"

    Public Overrides Property WizardStep As Wizards.WizardStepBase
        Get
            Return myWizardStep
        End Get
        Set(value As Wizards.WizardStepBase)
            ' Rebinding the step re-runs the setup below, but an empty description only hides the
            ' label and never shows it again.
            myWizardStep = value
            If myWizardStep IsNot Nothing Then
                If myWizardStep.Description.Length = 0 Then
                    CDescription.Visible = False
                Else
                    CDescription.Text = myWizardStep.Description
                End If
                ' When exactly one entry must be checked, the check-all and check-none buttons are
                ' hidden.
                If myWizardStep.MinimalCount = 1 AndAlso myWizardStep.MaximalCount = 1 Then
                    CtlButtonFlowLayoutPanel.Visible = False
                End If
                ' At first the filter fields are still false and empty, so this lazy enumerable
                ' yields all of Data.
                TextBooleanPairCollectionBindingSource.DataSource = New MiraRex.Utilities.Collections.FilteringEnumerable(Of TextBooleanPair)(myWizardStep.Data, AddressOf Filter)
                WinForms.FieldValuePairWizardStepControl.InitializeFieldEntry(myWizardStep.AdditionalFieldData, CAdditionalDataFieldEntry, myWizardStep.AllAdditionalFieldsEditable)
                MiraRex.WinForms.StandardForms.VisualStyleForm.ScaleControlToScaleFactor(Me)
            End If
        End Set
    End Property

#End Region

#Region "Filtering"

    Private Sub CountRowsSelected()
        ' Both counts cover all of Data, not only the filtered rows, e.g. "3 von 250 Elementen
        ' gewählt" while only 10 rows show.
        CCheckedCount.Text = String.Format("{0:N0} von {1:N0} Elementen gewählt", myWizardStep.GetCheckedEntries.Count, myWizardStep.Data.Count)
    End Sub

    Private Sub SetupFilter()
        ' For lists over 100 entries, turning the timer off and on again restarts its interval, so
        ' quick typing runs only one filter pass, after the last change.
        If myWizardStep.Data.Count > 100 Then
            CTimer.Enabled = False
            CTimer.Enabled = True
        Else
            Filter()
        End If
    End Sub

    Private Sub Filter()
        myOnlyActive = CFilterOnlyActive.Checked
        ' Example: "  abc  abc de " is trimmed, upper-cased and split on single spaces into "ABC",
        ' "", "ABC", "DE". Dropping the empty pieces and duplicates leaves "ABC" and "DE".
        myFilterWords = CFilterText.DatabaseValue.ToString.Trim.ToUpper.Split(" "c).Where(Function(text) text.Length > 0).Distinct.ToList
        ' ToList evaluates the predicate now, with the fields just set, and the binding source
        ' gets a fixed list.
        Dim filteredData = New MiraRex.Utilities.Collections.FilteringEnumerable(Of TextBooleanPair)(myWizardStep.Data, AddressOf Filter).ToList
        TextBooleanPairCollectionBindingSource.DataSource = filteredData
        If filteredData.Count = 0 AndAlso CGrid.Rows.Count > 0 Then
            CGrid.Rows(0).Visible = False ' das vermeidet zumindest die Anzeige zahlreicher leerer Zeilen
        End If
    End Sub

    Private Function Filter(item As TextBooleanPair) As Boolean
        ' An item passes only if it contains every word (an AND test), ignoring case through
        ' ToUpper on both sides.
        If myOnlyActive AndAlso Not item.Checked Then Return False
        Dim text As String = item.Text.ToUpper
        For Each word In myFilterWords
            If Not text.Contains(word) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Sets only the entries currently bound, so with a filter active just the visible rows change.
    ''' </summary>
    Private Sub CheckAll(check As Boolean)
        Try
            If ParentForm IsNot Nothing Then ParentForm.Cursor = Cursors.WaitCursor
            For Each entry As TextBooleanPair In CType(TextBooleanPairCollectionBindingSource.DataSource, IEnumerable(Of TextBooleanPair))
                entry.Checked = check
            Next
            CGrid.Invalidate()
        Finally
            ' The Finally block restores the cursor and focus even if setting an entry throws. The
            ' count is updated only after a clean run.
            If ParentForm IsNot Nothing Then ParentForm.Cursor = Cursors.Default
            CFilterText.Focus()
        End Try
        CountRowsSelected()
    End Sub

    Private Sub CCheckAll_Click(sender As Object, e As EventArgs) Handles CCheckAll.Click
        CheckAll(True)
    End Sub

    Private Sub CCheckNone_Click(sender As Object, e As EventArgs) Handles CCheckNone.Click
        CheckAll(False)
    End Sub

    Private Sub CGrid_KeyDown(sender As Object, e As KeyEventArgs) Handles CGrid.KeyDown
        ' Enter in the grid clicks the form's accept button. The key press is suppressed only when
        ' such a button exists.
        If e.KeyCode = Keys.Enter Then
            Dim form = FindForm()
            If form IsNot Nothing Then
                Dim button = form.AcceptButton
                If button IsNot Nothing Then
                    e.SuppressKeyPress = True
                    button.PerformClick()
                End If
            End If
        End If
    End Sub

    Private Sub CClearFilter_Click(sender As Object, e As EventArgs) Handles CClearFilter.Click
        CFilterText.DatabaseValue = DBNull.Value
        CFilterText.Focus()
    End Sub

    Private Sub CFilterText_TextChanged(sender As Object, e As EventArgs) Handles CFilterText.ContentChanged
        SetupFilter()
    End Sub

    Private Sub CFilterOnlyActive_CheckedChanged(sender As Object, e As EventArgs) Handles CFilterOnlyActive.CheckedChanged
        SetupFilter()
    End Sub

#End Region

#Region "KeyEvent Handling"

    ' Behandelt das Drücken von Steuerungstasten bei aktivem Filter-Textfeld. 
    Private Sub CFilterText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CFilterText.KeyDown
        ' Keys held with Shift or Alt are left to the text box.
        If Not e.Shift AndAlso Not e.Alt Then
            If e.Control AndAlso e.KeyCode = Keys.Space Then
                If CGrid.SelectedRows.Count = 1 Then
                    ' Column 0 holds the check box, so Ctrl+Space flips it for the one selected
                    ' row, e.g. False becomes True.
                    Dim cell = CGrid.SelectedRows(0).Cells(0)
                    cell.Value = Not CBool(cell.Value)
                    CountRowsSelected()
                    myIgnoreNextBlankKeyPress = True
                End If
                e.Handled = True
            Else
                Dim newRowIndex As Integer = -1
                If e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
                    ' With no row selected, Up or Down starts at row 0. With several rows
                    ' selected, the index stays -1 and nothing moves.
                    If CGrid.SelectedRows.Count = 0 Then
                        newRowIndex = 0
                    ElseIf CGrid.SelectedRows.Count = 1 Then
                        newRowIndex = CGrid.SelectedRows(0).Index
                        If e.KeyCode = Keys.Down Then
                            newRowIndex += 1
                        Else
                            newRowIndex -= 1
                        End If
                    End If
                    e.Handled = True
                ElseIf e.Control AndAlso e.KeyCode = Keys.PageDown Then
                    newRowIndex = CGrid.Rows.Count - 1
                    e.Handled = True
                ElseIf e.Control AndAlso e.KeyCode = Keys.PageUp Then
                    newRowIndex = 0
                    e.Handled = True
                End If
                ' Out-of-range moves are dropped, e.g. Up on row 0 gives -1 and the selection
                ' stays put.
                If newRowIndex >= 0 AndAlso newRowIndex < CGrid.Rows.Count Then
                    CGrid.ClearSelection()
                    Dim row = CGrid.Rows(newRowIndex)
                    row.Selected = True
                    ' Setting CurrentCell also scrolls the chosen row into view.
                    CGrid.CurrentCell = row.Cells(0)
                End If
            End If
        End If
    End Sub

    Private Sub CGrid_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles CGrid.CellClick
        ' Only clicks in the check box column can change the count.
        If e.ColumnIndex = 0 Then CountRowsSelected()
    End Sub

    Private Sub CGrid_CurrentCellDirtyStateChanged(sender As Object, e As System.EventArgs) Handles CGrid.CurrentCellDirtyStateChanged
        ' Commits the check box edit at once, so the bound entry and the count update without
        ' leaving the cell.
        CGrid.CommitEdit(DataGridViewDataErrorContexts.Commit)
        CountRowsSelected()
    End Sub

    ' Behandelt die Eingabe bei aktivem Filter-Textfeld. Verhindert Space-Eingabe, wenn 
    ' myIgnoreNextBlankKeyPress gesetzt ist (d.h. vorher <Strg-Leerzeichen> gedrückt wurde). 
    Private Sub CFilterText_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CFilterText.KeyPress
        If myIgnoreNextBlankKeyPress AndAlso e.KeyChar = " "c Then
            e.Handled = True
            myIgnoreNextBlankKeyPress = False
        End If
    End Sub

#End Region

    Private Sub CTimer_Tick(sender As Object, e As EventArgs) Handles CTimer.Tick
        ' Switching the timer off first makes each restart in SetupFilter cause only one delayed
        ' Filter() run.
        CTimer.Enabled = False
        Filter()
    End Sub

#Region "Prozedur: myWizardStep_... behandelt Ereignisherkunft WizardStep (Fehl,."

    Private Sub myWizardStep_EnableFields(sender As Object, e As IUserInterfaceEnableFieldsConnector.EnableFieldsEventArgs) Handles myWizardStep.EnableFields
        ' The step names a field, and the matching entry control is enabled or disabled.
        CAdditionalDataFieldEntry.EntryControl(e.Field).Enabled = e.Enable
    End Sub

    Private Sub myWizardStep_ErrorMessage(sender As Object, e As Wizards.ErrorMessageEventArgs) Handles myWizardStep.ErrorMessage
        If Not e.Field Is Nothing Then CAdditionalDataFieldEntry.ShowError(e.Field, e.Message)
    End Sub

    Private Sub myWizardStep_ResetErrors(sender As Object, e As EventArgs) Handles myWizardStep.ResetErrors
        CAdditionalDataFieldEntry.ResetErrors()
    End Sub

    Private Sub myWizardStep_WarningMessage(sender As Object, e As Wizards.WarningMessageEventArgs) Handles myWizardStep.WarningMessage
        ' Warnings are shown through the same ShowError call as errors. Messages without a field
        ' are not shown here.
        If Not e.Field Is Nothing Then CAdditionalDataFieldEntry.ShowError(e.Field, e.Message)
    End Sub

    Private Sub myWizardStep_SetFieldFocus(sender As Object, e As IUserInterfaceEnableFieldsConnector.SetFieldFocusEventArgs) Handles myWizardStep.SetFieldFocus
        CAdditionalDataFieldEntry.EntryControl(e.Field).Focus()
    End Sub

    Private Sub myWizardStep_SelectFieldText(sender As Object, e As IUserInterfaceEnableFieldsConnector.SelectFieldTextEventArgs) Handles myWizardStep.SelectFieldText
        Dim control = TryCast(CAdditionalDataFieldEntry.EntryControl(e.Field), TextBox)
        If control IsNot Nothing Then
            ' Selects only a range that lies inside the text, e.g. with text length 5, start 3 and
            ' length 2 passes, but start 3 and length 3 is skipped.
            If e.Start >= 0 AndAlso e.Length >= 0 AndAlso e.Start + e.Length <= control.Text.Length Then
                control.Select(e.Start, e.Length)
            End If
        End If
    End Sub

#End Region

#End Region

    Public Overrides Sub CompleteInitialization()
        ' The count label is filled only here and on changes, not in the WizardStep setter.
        CountRowsSelected()
    End Sub

    Private Sub CGrid_SelectionChanged(sender As Object, e As EventArgs) Handles CGrid.SelectionChanged
        ' Each selected row is matched to the first Data entry whose UniquePropertyValue equals
        ' the value in column 1. Rows with no match are dropped before the step is told.
        myWizardStep.RaiseDataSelectionChanged(CGrid.SelectedRows.Cast(Of DataGridViewRow).Select(Function(row) myWizardStep.Data.Where(Function(item) item.UniquePropertyValue.Equals(row.Cells(1).Value)).FirstOrDefault).Where(Function(item) item IsNot Nothing).ToArray)
    End Sub

End Class
