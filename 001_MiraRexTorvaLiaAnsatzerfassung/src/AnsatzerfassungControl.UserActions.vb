' Backs the budget entry grid control: it turns the filter panel into a DataView row filter,
' handles cell edits, runs grid commands and reacts to focus, resize and data events. Filter
' controls all funnel into ApplyFilter, which sets MainView's filters and then refreshes the
' navigator and, optionally, the totals. Cell edits reach ColumnChangedEventHandler, which marks
' the document edited, rounds the entered amounts and recomputes totals. Work that should wait
' until the current event finishes (focus correction, totals) is flagged and run later from the
' Application.Idle handler. The flags myIsSumming, myIsRounding and myIgnoreColumnChangedEvent
' keep edits made by the control itself from re-running that edit handling.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.WinForms
Imports MiraRex.WinForms.Controls
Imports System.Text
Imports System.Globalization

Partial Public Class AnsatzerfassungControl
    Inherits System.Windows.Forms.UserControl
    Implements MiraRex.ApplicationCreator.WinForms.IDataDocument

#Region "Member Variables"

#End Region

#Region "Controls"

#End Region

#Region "Convenience Functions for Working with this Form"

    ''' <summary>
    ''' Builds the filter in two layers: bc ANDs every active criterion, and bc2 ORs that result
    ''' with a match on rows whose HaushaltsstelleNummer ends in " gesamt". Once any criterion is
    ''' active, such rows stay visible. With no criterion, bc2 stays empty and RowFilter is cleared.
    ''' Nothing happens unless filteringActivated is True.
    ''' </summary>
    Private Sub ApplyFilter()
        Dim bc As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)

        Dim rowState As DataViewRowState

        If filteringActivated = True Then
            ' Switching subtotal rows off here raises cIncludeSubtotalRows_CheckedChanged, which
            ' sets myStore.IncludeSubtotalRows and rebinds the grid before the new filter is
            ' applied.
            cIncludeSubtotalRows.Checked = False

            If cFilterAll.Checked = True Then
                rowState = DataViewRowState.CurrentRows
            ElseIf cFilterChanged.Checked = True Then
                ' "Changed" shows only rows added or modified since the data was last accepted,
                ' using the row state rather than a filter expression.
                rowState = DataViewRowState.Added Or DataViewRowState.ModifiedCurrent
            ElseIf cFilterOpen.Checked = True Then
                rowState = DataViewRowState.CurrentRows
                ' "Open" keeps rows where either plan year amount is missing or zero. IsNull
                ' treats a DBNull amount as 0.
                bc.AddExpression("IsNull(Ansatz2, 0) = 0 OR IsNull(Ansatz3, 0) = 0")
            End If

            If Not cFilterNullRows.Checked Then
                ' Unless null rows are wanted, a row needs at least one non-zero value among the
                ' four Ansatz and two Ergebnis columns.
                bc.AddExpression("IsNull(Ansatz0, 0) <> 0 OR IsNull(Ergebnis0, 0) <> 0 OR IsNull(Ansatz1, 0) <> 0 OR IsNull(Ergebnis1, 0) <> 0 OR IsNull(Ansatz2, 0) <> 0 OR IsNull(Ansatz3, 0) <> 0")
            End If

            If cFilterAnsatzSmallerErgebnis.Checked Then
                ' Keeps rows where either plan year amount is below either Ergebnis value, with
                ' missing values counted as 0.
                bc.AddExpression("IsNull(Ansatz2, 0) < IsNull(Ergebnis0, 0) OR IsNull(Ansatz2, 0) < IsNull(Ergebnis1, 0) OR IsNull(Ansatz3, 0) < IsNull(Ergebnis0, 0) OR IsNull(Ansatz3, 0) < IsNull(Ergebnis1, 0)")
            End If

            ' digitFilterStart is passed to each AddFilter call of a series. It is reset to zero
            ' before the negative series, so both series start from the same value. The widths
            ' used are 2, 4, 2, 4 and then 6.
            Dim digitFilterStart As Integer = 0

            AddFilter(bc, digitFilterStart, cFilterSachbuchteil, 2, False)
            AddFilter(bc, digitFilterStart, cFilterGliederung, 4, False)
            AddFilter(bc, digitFilterStart, cFilterObjekt, 2, False)
            AddFilter(bc, digitFilterStart, cFilterGruppierung, 4, False)
            AddFilter(bc, cFilterUnterkonto, 6, False)

            digitFilterStart = 0

            AddFilter(bc, digitFilterStart, cNegativeFilterSachbuchteil, 2, True)
            AddFilter(bc, digitFilterStart, cNegativeFilterGliederung, 4, True)
            AddFilter(bc, digitFilterStart, cNegativeFilterObjekt, 2, True)
            AddFilter(bc, digitFilterStart, cNegativeFilterGruppierung, 4, True)
            AddFilter(bc, cNegativeFilterUnterkonto, 6, True)

            ' A trailing dot is dropped before matching. For example, "3.1." becomes "3.1", which
            ' matches the number "3.1" itself and anything under "3.1.*".
            Dim verursachendeOeNummer As String = cFilterVerursachendeOENummer.Text
            If verursachendeOeNummer.Length > 0 Then
                If verursachendeOeNummer.EndsWith(".") Then
                    verursachendeOeNummer = verursachendeOeNummer.Substring(0, verursachendeOeNummer.Length - 1)
                End If

                bc.AddExpression(String.Format("(VerursachendeOENummer = '{0}' OR VerursachendeOENummer LIKE '{1}')", verursachendeOeNummer, verursachendeOeNummer & ".*"))
            End If

            AddFilter(bc, "KostenstelleNummer", cFilterKostenstelle.Text, 2, False, 0)
            ' The Kostentraeger text is padded with "?" to at least four characters. Its first two
            ' characters filter the group number and the next two filter the number. "12" becomes
            ' "12??", giving "12" and "??", and an empty box gives "??" for both. Characters after
            ' the fourth are ignored.
            AddFilter(bc, "KostentraegerGruppeNummer", cFilterKostentraeger.Text.PadRight(4, "?"c).Substring(0, 2), 2, False, 0)
            AddFilter(bc, "KostentraegerNummer", cFilterKostentraeger.Text.PadRight(4, "?"c).Substring(2, 2), 2, False, 0)

            ' Index 0 of the Bewirtschafter list means no filter. Index 1 selects rows without a
            ' Bewirtschafter (null mapped to -1). Any later index filters on the selected item's
            ' text, placed into the expression as a number.
            If cFilterBewirtschafter.SelectedIndex = 1 Then
                bc.AddExpression("ISNULL(BewirtschafterNummer, -1) = -1")
            ElseIf cFilterBewirtschafter.SelectedIndex > 1 Then
                bc.AddExpression("BewirtschafterNummer = " & cFilterBewirtschafter.SelectedItem.ToString())
            End If

            ' The negative list mirrors the positive one: index 1 keeps rows that have a
            ' Bewirtschafter, and a later index keeps rows with none or with a different one.
            If cNegativeFilterBewirtschafter.SelectedIndex = 1 Then
                bc.AddExpression("ISNULL(BewirtschafterNummer, -1) <> -1")
            ElseIf cNegativeFilterBewirtschafter.SelectedIndex > 1 Then
                bc.AddExpression("ISNULL(BewirtschafterNummer, -1) = -1 OR BewirtschafterNummer <> " & cNegativeFilterBewirtschafter.SelectedItem.ToString())
            End If

            Dim bc2 As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithOr)
            If bc.HasCondition Then
                bc2.AddExpression("HaushaltsstelleNummer LIKE '* gesamt'")
                bc2.AddExpression(bc.ToString())
            End If

            Cursor = Cursors.WaitCursor

            Try
                ' Both view filters are assigned inside the wait cursor, because each assignment
                ' makes the DataView re-evaluate its rows.
                MainView.RowFilter = bc2.ToString()
                MainView.RowStateFilter = rowState
            Finally
                Cursor = Cursors.Default
            End Try

            SetNavigator()

            ' Totals are recomputed only when they are meant to follow the filter. Totals over all
            ' rows do not change with the filter.
            If cTotalFilteredOnly.Checked Then
                ComputeTotals(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits the grid's pending cell edit and then the binding's current row edit. Focus is then
    ''' moved off the grid and back, so the grid goes through leave and enter again.
    ''' </summary>
    Private Sub EndEdit()
        cMainGrid.EndEdit()
        BindingContext(MainView).EndCurrentEdit()

        cFilterSelection.Focus()
        cMainGrid.Focus()
    End Sub

    Private Function GetFontHeight(ByVal font As Font) As Integer
        Using g As Graphics = CreateGraphics()
            Return CInt(font.GetHeight(g))
        End Using
    End Function

    ''' <summary>
    ''' Maps a font size list index to points, counting up from MinFontSize. An index that lands
    ''' outside MinFontSize..MaxFontSize, such as -1 for no selection, gives DefaultFontSize
    ''' instead.
    ''' </summary>
    Private Shared Function GetFontPointsFromIndex(ByVal selectedIndex As Integer) As Integer
        Dim fontPoints As Integer = MinFontSize + selectedIndex

        If fontPoints >= MinFontSize AndAlso fontPoints <= MaxFontSize Then
            Return fontPoints
        Else
            Return DefaultFontSize
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetFontPointsFromIndex. Out-of-range sizes fall back to the index of
    ''' DefaultFontSize, so the recursion ends only if DefaultFontSize lies within the range.
    ''' </summary>
    Private Function GetIndexFromFontPoints(ByVal fontPoints As Integer) As Integer
        If fontPoints >= MinFontSize AndAlso fontPoints <= MaxFontSize Then
            Return fontPoints - MinFontSize
        Else
            Return GetIndexFromFontPoints(DefaultFontSize)
        End If
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
    Private Sub SetGridFont()
        Dim fontPoints As Integer = GetFontPointsFromIndex(CFontSize.SelectedIndex)

        If Not myGridFontsByFontPoints.ContainsKey(fontPoints) Then
            myGridFontsByFontPoints(fontPoints) = New Font(cMainGrid.Font.FontFamily, CSng(fontPoints))
        End If

        cMainGrid.Font = myGridFontsByFontPoints(fontPoints)
        cTotalsGrid.Font = cMainGrid.Font
        ResizeTotals()
        ' Sizes the totals grid for five lines with 10 pixels each of padding: a 15-pixel font
        ' gives (15 + 10) * 5 = 125 pixels.
        cTotalsGrid.Height = (Me.GetFontHeight(cTotalsGrid.Font) + 10) * 5

        CErlaeuterung0.Font = cMainGrid.Font
        CErlaeuterung1.Font = cMainGrid.Font
        CErlaeuterung2.Font = cMainGrid.Font
        CErlaeuterung3.Font = cMainGrid.Font

        SaveFontSize()
    End Sub

    ''' <summary>
    ''' Makes a value fit for tab-separated clipboard text. Nothing and DBNull become empty. A value
    ''' containing a quote, tab, CR or LF is wrapped in quotes with inner quotes doubled, so ab"c
    ''' becomes "ab""c".
    ''' </summary>
    Private Function FormatCsvString(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return String.Empty
        Else
            Dim result As String = value.ToString()

            If result.Contains("""") OrElse result.Contains(vbTab) OrElse _
                result.Contains(vbCr) OrElse result.Contains(vbLf) Then

                Return """" & result.Replace("""", """""") & """"
            Else
                Return result
            End If
        End If
    End Function

    ''' <summary>
    ''' Copies every row of the store's first table, not just the filtered view. The columns follow
    ''' the grid's column order and are read through each column's DataPropertyName, so every grid
    ''' column needs a matching table column. Four Erläuterung columns, one per year from Startjahr
    ''' to Startjahr + 3, are added at the end.
    ''' </summary>
    Private Sub CopyAllDataToClipboard()
        Cursor = Cursors.WaitCursor

        Try
            Dim builder As New StringBuilder()

            Dim isFirst As Boolean = True

            For Each column As DataGridViewColumn In cMainGrid.Columns
                If isFirst Then
                    isFirst = False
                Else
                    builder.Append(ControlChars.Tab)
                End If

                builder.Append(column.HeaderText)
            Next

            For year As Integer = Store.Startjahr To Store.Startjahr + 3
                builder.Append(ControlChars.Tab)
                builder.Append(String.Format("Erläuterung {0}", year))
            Next

            builder.Append(Environment.NewLine)

            For Each row As DataRow In myStore.Data.Tables(0).Rows
                isFirst = True

                For Each column As DataGridViewColumn In cMainGrid.Columns
                    If isFirst Then
                        isFirst = False
                    Else
                        builder.Append(ControlChars.Tab)
                    End If

                    Dim value As Object = row(column.DataPropertyName)
                    If value IsNot Nothing AndAlso Not Convert.IsDBNull(value) Then
                        ' Decimals are written with two decimals and the current culture's group
                        ' separator, and they bypass the quoting applied to other values.
                        If TypeOf value Is Decimal Then
                            builder.Append(CDec(value).ToString("N2", CultureInfo.CurrentCulture))
                        Else
                            builder.Append(FormatCsvString(value))
                        End If
                    End If
                Next

                For i As Integer = 0 To 3
                    builder.Append(ControlChars.Tab)
                    builder.Append(FormatCsvString(row("Erlaeuterung" & i.ToString())))
                Next

                builder.Append(Environment.NewLine)
            Next

            My.Computer.Clipboard.SetText(builder.ToString())
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Rounds a non-null amount to a whole number with Decimal.Round, which rounds halves to the
    ''' even neighbour: 2.5 becomes 2 and 3.5 becomes 4. The column is written only when the value
    ''' changes, which limits the ColumnChanged events this raises.
    ''' </summary>
    Private Shared Sub RoundEnteredAnsatz(ByVal row As DataRow, ByVal columnName As String)
        Dim value As Object = row(columnName)

        If value IsNot Nothing And Not Convert.IsDBNull(value) Then
            Dim ansatz As Decimal = CType(value, Decimal)
            Dim roundedAnsatz As Decimal = Decimal.Round(ansatz)

            If ansatz <> roundedAnsatz Then
                row(columnName) = roundedAnsatz
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rounds both plan year amounts of the current row. It is called from
    ''' ColumnChangedEventHandler, whose myIsRounding flag stops the writes made here from
    ''' re-entering the rounding.
    ''' </summary>
    Private Sub RoundEnteredAnsatz()
        If MainView.Count > 0 Then
            Dim drv As DataRowView = CType(BindingContext(MainView).Current, DataRowView)

            If drv IsNot Nothing Then
                Dim row As DataRow = drv.Row

                RoundEnteredAnsatz(row, "Ansatz2")
                RoundEnteredAnsatz(row, "Ansatz3")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Colours subtotal rows by position. This assumes grid rows appear in the same order as
    ''' MainView enumerates them, with rowIndex starting at 0. Unterkonto subtotals are light gray,
    ''' other subtotals dark gray, both with white text.
    ''' </summary>
    Private Sub SetSubtotalRowStyles()
        Dim rowIndex As Integer

        For Each drv As DataRowView In MainView
            Dim row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = _
                CType(drv.Row, AnsatzerfassungDataSet.AnsatzerfassungSelectRow)

            If Store.IsSubtotal(row) Then
                With cMainGrid.Rows(rowIndex).DefaultCellStyle
                    If Store.IsUnterkontoSubtotal(row) Then
                        .BackColor = Color.LightGray
                    Else
                        .BackColor = Color.DarkGray
                    End If

                    .ForeColor = Color.White
                End With
            End If

            rowIndex += 1
        Next
    End Sub

    ''' <summary>
    ''' Opens the report preview modally over the current store and filtered view. The dialog is
    ''' disposed afterwards and the cursor is restored even if the preview throws.
    ''' </summary>
    Private Sub PrintData()
        Try
            Me.Cursor = Cursors.WaitCursor
            Using dialog As New ReportPreview(myStore, Me.MainView)
                dialog.Icon = Me.ParentForm.Icon

                dialog.ShowDialog(Me)
            End Using
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Raises OnAvailableCommandsChanged only when the marker first changes to Edited, so further
    ''' edits do not raise it again.
    ''' </summary>
    Private Sub MarkEdited()
        If Me.cRowMarker.State <> RowMarker.RowMarkerState.Edited Then
            Me.cRowMarker.State = RowMarker.RowMarkerState.Edited
            Me.OnAvailableCommandsChanged(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The wizard is shown both comments, but only the incoming comment is written back, and the
    ''' document is marked edited only when that comment actually changed.
    ''' </summary>
    Private Sub EditComments()
        Dim wizard As New EditCommentsWizard(myStore.OutgoingComment, myStore.IncomingComment)
        If WizardDialog.InvokeWizard(Me, wizard) Then
            If myStore.IncomingComment <> wizard.IncomingComment Then
                myStore.IncomingComment = wizard.IncomingComment
                MarkEdited()
            End If
        End If
    End Sub

    Private Sub CopyValueFromFirstToSecondPlanYear()
        If MainView.Count > 0 Then
            Dim drv As DataRowView = CType(BindingContext(MainView).Current, DataRowView)

            If drv IsNot Nothing Then
                Dim row As DataRow = drv.Row

                ' This write raises ColumnChanged, so the copied amount goes through the usual
                ' edit handling: marking, rounding and totals.
                row("Ansatz3") = row("Ansatz2")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the latest explanation into Erlaeuterung2, taking Erlaeuterung1 if it is non-empty
    ''' and otherwise Erlaeuterung0. Nothing is written when both are empty, when the target is
    ''' filled and overwriting is off, when the target already equals the source, or when IsReadOnly
    ''' is not exactly False. A DBNull IsReadOnly therefore also blocks the copy.
    ''' </summary>
    Private Sub CopyLatestErlaeuterungenToFirstPlanYear(ByVal row As DataRow, ByVal overwriteNonEmptyTargetValue As Boolean)
        Dim newErlaeuterung2 As String = row("Erlaeuterung1").ToString()
        If newErlaeuterung2.Length = 0 Then
            newErlaeuterung2 = row("Erlaeuterung0").ToString()
        End If
        If newErlaeuterung2.Length > 0 Then
            If overwriteNonEmptyTargetValue OrElse row("Erlaeuterung2").ToString().Length = 0 Then
                If row("Erlaeuterung2").ToString() <> newErlaeuterung2 Then
                    If row("IsReadOnly").Equals(False) Then
                        row("Erlaeuterung2") = newErlaeuterung2
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' For the current row the copy always overwrites, without asking first.
    ''' </summary>
    Private Sub CopyLatestErlaeuterungenToFirstPlanYearForCurrentHaushaltsstelle()
        If MainView.Count > 0 Then
            Dim drv As DataRowView = CType(BindingContext(MainView).Current, DataRowView)
            If drv IsNot Nothing Then
                CopyLatestErlaeuterungenToFirstPlanYear(drv.Row, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Yes overwrites filled explanations, No fills only empty ones, and Cancel stops before any
    ''' row changes. Only rows passing the current filter are processed.
    ''' </summary>
    Private Sub CopyLatestErlaeuterungenToFirstPlanYearForVisibleHaushaltsstellen()
        If MainView.Count > 0 Then
            Dim overwriteNonEmptyValues As Boolean
            Dim yesNoCancel As DialogResult = MessageBox.Show( _
                Me.ParentForm, _
                "Dieser Befehl kopiert die nicht-leeren jüngsten Erläuterungen der ersten beiden Jahre aller gefilterten Haushaltsstellen ins erste Planjahr." & Environment.NewLine & Environment.NewLine & _
                "Möchten Sie ausgefüllte Erläuterungen im ersten Planjahr dabei überschreiben?", _
                Me.ParentForm.Text, _
                MessageBoxButtons.YesNoCancel, _
                MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button1)

            Select Case yesNoCancel
                Case Windows.Forms.DialogResult.Cancel
                    Exit Sub
                Case Windows.Forms.DialogResult.Yes
                    overwriteNonEmptyValues = True
                Case Windows.Forms.DialogResult.No
                    overwriteNonEmptyValues = False
            End Select

            For Each drv As DataRowView In MainView
                CopyLatestErlaeuterungenToFirstPlanYear(drv.Row, overwriteNonEmptyValues)
            Next
        End If
    End Sub

#End Region

#Region "Application Idle Handling"

    ''' <summary>
    ''' Runs the work that CurrentCellChanged put off. Each flag is cleared before its work runs, so
    ''' work that sets the flag again is picked up on a later idle pass. The wait cursor, for
    ''' example the one set in IncludeSubtotalRowsChanging, is reset here.
    ''' </summary>
    Private Sub ApplicationIdleHandler(ByVal sender As Object, ByVal e As EventArgs)
        If correctFocusDelayed Then
            correctFocusDelayed = False
            CorrectFocus()
        End If

        If computeTotalsDelayed Then
            computeTotalsDelayed = False
            ComputeTotals(False)
        End If

        Cursor = Cursors.Default
    End Sub

#End Region

#Region "UI"

    Private Sub AnsatzerfassungControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Application.Idle is a shared event, so the handler added in Load must be removed here.
        ' Otherwise the application would keep referencing the disposed control and calling it.
        RemoveHandler Application.Idle, AddressOf Me.ApplicationIdleHandler
    End Sub

    Private Sub AnsatzerfassungControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AddHandler Application.Idle, AddressOf Me.ApplicationIdleHandler
    End Sub

    Private Sub AnsatzerfassungControl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        cRowMarker.FormHasFocus = True

        CorrectFocus()
    End Sub

    Private Sub AnsatzerfassungControl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        cRowMarker.FormHasFocus = False
    End Sub

    ''' <summary>
    ''' Totals are resized only once a store exists. The totals group box height seen at the first
    ''' resize is kept as its default height.
    ''' </summary>
    Private Sub AnsatzerfassungControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If myStore IsNot Nothing Then
            ResizeTotals()
        End If

        If defaultGroupBoxHeight = 0 Then
            defaultGroupBoxHeight = cTotalsStyle.Height
        End If
    End Sub

    ''' <summary>
    ''' Invalid input is answered with a beep and the cell is cleared to DBNull. ThrowException is
    ''' set to False, so the grid does not raise the error dialog.
    ''' </summary>
    Private Sub cMainGrid_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles cMainGrid.DataError
        Beep()
        cMainGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = DBNull.Value
        e.ThrowException = False
    End Sub

    Private Sub cMainGrid_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles cMainGrid.GotFocus
        CorrectFocus()
    End Sub

    ''' <summary>
    ''' Focus correction and the totals update are left to the idle handler. The plan year amount
    ''' columns and the next-year Erläuterung boxes are made read-only for subtotal rows and rows
    ''' flagged IsReadOnly.
    ''' </summary>
    Private Sub cMainGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cMainGrid.CurrentCellChanged
        correctFocusDelayed = True
        SetNavigator()
        computeTotalsDelayed = True
        If cMainGrid.CurrentRow IsNot Nothing Then
            Dim currentDRV As DataRowView = CType(cMainGrid.CurrentRow.DataBoundItem, DataRowView)
            Dim currentRow As DataRow = currentDRV.Row
            Dim isSubtotal As Boolean = _
                Store.IsSubtotal(CType(currentRow, AnsatzerfassungDataSet.AnsatzerfassungSelectRow)) OrElse _
                currentRow("IsReadOnly").Equals(True)
            cMainGrid.Columns("Ansatz2").ReadOnly = isSubtotal
            cMainGrid.Columns("Ansatz3").ReadOnly = isSubtotal
            CCopyErlaeuterungenCurrent.Enabled = Not isSubtotal
            CErlaeuterung2.ReadOnly = isSubtotal
            CErlaeuterung3.ReadOnly = isSubtotal
        End If

    End Sub

    ''' <summary>
    ''' Edits made while totals are being summed, or while myIgnoreColumnChangedEvent is set, are
    ''' ignored. myIsRounding stops the rounding writes from re-entering rounding and totals.
    ''' </summary>
    Private Sub ColumnChangedEventHandler(ByVal sender As Object, ByVal e As DataColumnChangeEventArgs)
        If Not myIsSumming And Not myIgnoreColumnChangedEvent Then
            MarkEdited()

            If Not myIsRounding Then
                myIsRounding = True

                Try
                    RoundEnteredAnsatz()

                    ComputeTotals(True)
                Finally
                    myIsRounding = False
                End Try
            End If
        End If

    End Sub

    Private Sub cFilterAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterAll.CheckedChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterChanged_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterChanged.CheckedChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterOpen_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterOpen.CheckedChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterNullRows_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterNullRows.CheckedChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterAnsatzSmallerErgebnis_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterAnsatzSmallerErgebnis.CheckedChanged
        ApplyFilter()
    End Sub

    ''' <summary>
    ''' SavedSuccessfully is set once SaveData returns. An exception from SaveData passes on to the
    ''' row marker instead.
    ''' </summary>
    Private Sub cRowMarker_SaveData(ByVal sender As Object, ByVal e As RowMarker.SaveDataEventArgs) Handles cRowMarker.SaveData
        SaveData()
        e.SavedSuccessfully = True
    End Sub

    Private Sub cNavigator_MoveToRow(ByVal sender As Object, ByVal e As RowNavigator.MoveToRowEventArgs) Handles cNavigator.MoveToRow
        ' Moving to the first cell of the target row raises CurrentCellChanged, which updates the
        ' navigator and the read-only state.
        cMainGrid.CurrentCell = cMainGrid.Rows(e.TargetRowNumber).Cells(0)
    End Sub

    ''' <summary>
    ''' Each handler serves both the positive and the negative filter box of the same segment.
    ''' </summary>
    Private Sub cFilterSachbuchteil_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterSachbuchteil.TextChanged, cNegativeFilterSachbuchteil.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterGliederung_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterGliederung.TextChanged, cNegativeFilterGliederung.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterObjekt_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterObjekt.TextChanged, cNegativeFilterObjekt.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterGruppierung_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterGruppierung.TextChanged, cNegativeFilterGruppierung.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterUnterkonto_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterUnterkonto.TextChanged, cNegativeFilterUnterkonto.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterBewirtschafter_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterBewirtschafter.SelectedIndexChanged, cNegativeFilterBewirtschafter.SelectedIndexChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterVerursachendeOENummer_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterVerursachendeOENummer.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterKostenstelle_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterKostenstelle.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cFilterKostentraeger_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cFilterKostentraeger.TextChanged
        ApplyFilter()
    End Sub

    Private Sub cTotalAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cTotalAll.CheckedChanged
        ComputeTotals(False)
    End Sub

    Private Sub cTotalFilteredOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cTotalFilteredOnly.CheckedChanged
        ComputeTotals(False)
    End Sub

    ''' <summary>
    ''' While the store rebuilds its rows, the ColumnChanged handler is detached and the grid is
    ''' unbound, so the rebuild is neither handled as user edits nor shown halfway. The wait cursor
    ''' stays until the next idle pass.
    ''' </summary>
    Private Sub myStore_IncludeSubtotalRowsChanging(ByVal sender As Object, ByVal e As System.EventArgs) Handles myStore.IncludeSubtotalRowsChanging
        Cursor = Cursors.WaitCursor
        RemoveHandler myStore.Data.AnsatzerfassungSelect.ColumnChanged, AddressOf Me.ColumnChangedEventHandler
        cMainGrid.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Rebinds the grid and sets the alternating row colour. With subtotal rows shown, alternating
    ''' rows are plain and only subtotals are coloured. The ColumnChanged handler is attached again
    ''' last.
    ''' </summary>
    Private Sub myStore_IncludeSubtotalRowsChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myStore.IncludeSubtotalRowsChanged
        cMainGrid.DataSource = MainView

        If myStore.IncludeSubtotalRows Then
            cMainGrid.AlternatingRowsDefaultCellStyle.BackColor = SystemColors.Window
            SetSubtotalRowStyles()
        Else
            cMainGrid.AlternatingRowsDefaultCellStyle.BackColor = SystemColors.ControlLight
        End If
        AddHandler myStore.Data.AnsatzerfassungSelect.ColumnChanged, AddressOf Me.ColumnChangedEventHandler
    End Sub

    Private Sub cIncludeSubtotalRows_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cIncludeSubtotalRows.CheckedChanged
        myStore.IncludeSubtotalRows = cIncludeSubtotalRows.Checked
    End Sub

    Private Sub cBrowseHaushaltsstelle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cBrowseHaushaltsstelle.Click
        ' An empty Guid means there is no current Haushaltsstelle, so nothing is browsed.
        If Not CurrentHaushaltsstelleId.Equals(Guid.Empty) Then
            OnBrowseHaushaltsstelle(New BrowseHaushaltsstelleEventArgs(CurrentHaushaltsstelleId))
        End If
    End Sub

    Private Sub CCopyValue_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCopyValue.Click
        CopyValueFromFirstToSecondPlanYear()
    End Sub

    Private Sub cReconnectToDatabase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cReconnectToDatabase.Click
        Dim e2 As New ReconnectToDatabaseEventArgs()
        OnReconnectToDatabase(e2)
        ' After a successful reconnect, the reconnect and comments buttons are disabled.
        cReconnectToDatabase.Enabled = Not e2.Successful
        cComments.Enabled = Not e2.Successful
    End Sub

    Private Sub CFontSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CFontSize.SelectedIndexChanged
        Try
            Cursor = Cursors.WaitCursor
            SetGridFont()
        Finally
            Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub CCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CCopy.Click
        CopyAllDataToClipboard()
    End Sub

    Private Sub cPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cPrint.Click
        PrintData()
    End Sub

    ''' <summary>
    ''' The pending edit is committed before the wizard reads the view. While the wizard writes
    ''' amounts, per-cell handling is suppressed. If the wizard reports success, the document is
    ''' marked edited and totals are recomputed once. The Finally block clears the flag even if the
    ''' wizard throws.
    ''' </summary>
    Private Sub CCalculate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CCalculate.Click
        EndEdit()
        myIgnoreColumnChangedEvent = True
        Try
            If WizardDialog.InvokeWizard(Me, New AnsatzGrowthWizard(myStore.Startjahr, MainView)) Then
                MarkEdited()
                ComputeTotals(True)
            End If
        Finally
            myIgnoreColumnChangedEvent = False
        End Try
    End Sub

    Private Sub cComments_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cComments.Click
        EditComments()
    End Sub

#End Region

End Class
