' Hosts an editable grid of budget rows and keeps a separate five-row totals table and grid in
' step with it. Totals are recomputed by walking either the visible view or every table row. The
' same pass writes accumulated amounts back into subtotal rows, with past-amount columns made
' writable and myIsSumming set only while this runs. After totals, RefreshData resizes the totals
' grid so its amount columns line up under the main grid and updates the navigator. The file also
' persists the chosen font size per workstation and turns semicolon-separated digit patterns with
' '?' wildcards into SUBSTRING filter expressions.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.WinForms
Imports MiraRex.Configuration
Imports MiraRex.WinForms.Controls
Imports System.Globalization

Partial Public Class AnsatzerfassungControl
    Inherits System.Windows.Forms.UserControl
    Implements IDataDocument

    ''' <summary>
    ''' Events from the Store are handled through WithEvents. When it is Nothing, ComputeTotals
    ''' skips the subtotal pass, but SaveData calls Save on it without checking.
    ''' </summary>
    Private WithEvents myStore As Store

    ''' <summary>
    ''' These three helpers only raise the matching event with this control as sender, so overriding
    ''' or calling them is the single place to hook each notification.
    ''' </summary>
    Protected Sub OnAvailableCommandsChanged(ByVal e As EventArgs)
        RaiseEvent AvailableCommandsChanged(Me, e)
    End Sub

    Protected Sub OnBrowseHaushaltsstelle(ByVal e As BrowseHaushaltsstelleEventArgs)
        RaiseEvent BrowseHaushaltsstelle(Me, e)
    End Sub

    Protected Sub OnReconnectToDatabase(ByVal e As ReconnectToDatabaseEventArgs)
        RaiseEvent ReconnectToDatabase(Me, e)
    End Sub

    ''' <summary>
    ''' Without a persistence handler the default size is used; otherwise the workstation-scoped
    ''' setting is read, with DefaultFontSize as fallback, and converted with CInt before being
    ''' mapped to a list index.
    ''' </summary>
    Private Sub RestoreFontSize()
        If ConfigurationManager.DefaultPersistenceHandler Is Nothing Then
            CFontSize.SelectedIndex = GetIndexFromFontPoints(DefaultFontSize)
        Else
            CFontSize.SelectedIndex = GetIndexFromFontPoints(CInt(ConfigurationManager.Item(FontSizeConfigurationKey, OptionScope.WorkStation, DefaultFontSize)))
        End If
    End Sub

    ''' <summary>
    ''' Nothing is written when no persistence handler exists, so the chosen size then lasts only
    ''' for the session.
    ''' </summary>
    Private Sub SaveFontSize()
        If ConfigurationManager.DefaultPersistenceHandler IsNot Nothing Then
            ConfigurationManager.Item(FontSizeConfigurationKey, OptionScope.WorkStation) = GetFontPointsFromIndex(CFontSize.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' The result is the column's position in collection order, matched on DataPropertyName rather
    ''' than on the column name. An unmatched name throws instead of returning -1.
    ''' </summary>
    Private Shared Function ColumnNumberByMappingName(ByVal grid As DataGridView, ByVal mappingName As String) As Integer
        Dim index As Integer
        For Each column As DataGridViewColumn In grid.Columns
            If column.DataPropertyName = mappingName Then Return index
            index += 1
        Next
        Throw New ArgumentException("Ungültiger Mappingname " & mappingName)
    End Function

    ''' <summary>
    ''' Keeps the cursor from resting left of the Ansatz2 column. For example, with the current cell
    ''' in column 1 and Ansatz2 at 5, focus moves to column 5 of the same row. The early return
    ''' avoids the lookup throwing while the grid has no columns yet.
    ''' </summary>
    Private Sub CorrectFocus()
        If cMainGrid.Columns.Count <= 0 Then Return

        Dim column As Integer = ColumnNumberByMappingName(cMainGrid, "Ansatz2")
        With cMainGrid
            If Not .CurrentCell Is Nothing AndAlso .CurrentCell.ColumnIndex < column Then
                .CurrentCell = .CurrentRow.Cells(column)
            End If
        End With
    End Sub

    Private Sub SetNavigator()
        ' The row number is -1 when the view is empty or no row is current.
        cNavigator.RowCount = MainView.Count
        If MainView.Count > 0 AndAlso Not cMainGrid.CurrentRow Is Nothing Then
            cNavigator.RowNumber = cMainGrid.CurrentRow.Index
        Else
            cNavigator.RowNumber = -1
        End If
    End Sub

    Private Shared Function DecimalValue(ByVal o As Object) As Decimal
        ' Nothing and DBNull both count as 0. Any other value must be a boxed Decimal, or
        ' DirectCast throws.
        If o Is Nothing OrElse Convert.IsDBNull(o) Then Return 0
        Return DirectCast(o, Decimal)
    End Function

    ''' <summary>
    ''' Returns the text before the first space, or the whole number if there is none. "1234 5"
    ''' gives "1234". A space at position 15 means the 15-character main part gets ".000000"
    ''' appended.
    ''' </summary>
    Private Shared Function GetHaushaltsstelleMainNumber(ByVal row As System.Data.DataRow) As String
        Dim number As String = DirectCast(row("HaushaltsstelleNummer"), String)
        Dim spaceIndex As Integer = number.IndexOf(" "c)

        If spaceIndex < 0 Then Return number
        If spaceIndex = 15 Then Return number.Substring(0, spaceIndex) & ".000000"
        Return number.Substring(0, spaceIndex)
    End Function

    ''' <summary>
    ''' Sum column x is read from the row column at the same offset from Ansatz0. With Ansatz0 at
    ''' row column 4, at totals column 1, and sumColumnFirst 3 (Ansatz2), x = 0 reads row column 6.
    ''' The six subtotal slots hold Ansatz0–3 and then Ergebnis0–1, and are filled regardless of
    ''' which columns are being totalled.
    ''' </summary>
    Private Shared Sub ComputeTotalsRow(ByVal baseColumnAnsatz0 As Integer, ByVal sumColumnAnsatz0 As Integer, ByVal sumColumnFirst As Integer, ByVal columns As Integer, ByVal haushaltsstelleMainNumber As String, ByVal haushaltsstelleSum() As Decimal, ByVal einnahmen() As Decimal, ByVal ausgaben() As Decimal, ByVal row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow, ByVal subtotalComputing() As Decimal, ByVal subtotalUnterkontoComputing() As Decimal)
        For x As Integer = 0 To columns - 1
            Dim value As Decimal = DecimalValue(row.Item(x + baseColumnAnsatz0 + sumColumnFirst - sumColumnAnsatz0))
            If GetHaushaltsstelleMainNumber(row) = haushaltsstelleMainNumber Then
                haushaltsstelleSum(x) += value
            End If

            ' A Vorzeichen of zero counts as expenditure, like negative values.
            If row.Vorzeichen > 0 Then
                einnahmen(x) += value
            Else
                ausgaben(x) += value
            End If
        Next

        ' Zwischensumme
        If Not row.IsAnsatz0Null Then
            subtotalComputing(0) += row.Ansatz0
            subtotalUnterkontoComputing(0) += row.Ansatz0
        End If
        If Not row.IsAnsatz1Null Then
            subtotalComputing(1) += row.Ansatz1
            subtotalUnterkontoComputing(1) += row.Ansatz1
        End If
        If Not row.IsAnsatz2Null Then
            subtotalComputing(2) += row.Ansatz2
            subtotalUnterkontoComputing(2) += row.Ansatz2
        End If
        If Not row.IsAnsatz3Null Then
            subtotalComputing(3) += row.Ansatz3
            subtotalUnterkontoComputing(3) += row.Ansatz3
        End If
        If Not row.IsErgebnis0Null Then
            subtotalComputing(4) += row.Ergebnis0
            subtotalUnterkontoComputing(4) += row.Ergebnis0
        End If
        If Not row.IsErgebnis1Null Then
            subtotalComputing(5) += row.Ergebnis1
            subtotalUnterkontoComputing(5) += row.Ergebnis1
        End If
    End Sub

    ''' <summary>
    ''' A Nothing target occurs for detail rows that come before the first subtotal row; their
    ''' accumulated sums are dropped. Only values that differ are assigned, leaving equal columns
    ''' untouched.
    ''' </summary>
    Private Shared Sub SaveSubtotals(ByVal target As AnsatzerfassungDataSet.AnsatzerfassungSelectRow, ByVal amounts() As Decimal)
        If target Is Nothing Then Return

        If target.Ansatz0 <> amounts(0) Then
            target.Ansatz0 = amounts(0)
        End If
        If target.Ansatz1 <> amounts(1) Then
            target.Ansatz1 = amounts(1)
        End If
        If target.Ansatz2 <> amounts(2) Then
            target.Ansatz2 = amounts(2)
        End If
        If target.Ansatz3 <> amounts(3) Then
            target.Ansatz3 = amounts(3)
        End If
        If target.Ergebnis0 <> amounts(4) Then
            target.Ergebnis0 = amounts(4)
        End If
        If target.Ergebnis1 <> amounts(5) Then
            target.Ergebnis1 = amounts(5)
        End If
    End Sub

    ''' <summary>
    ''' Relative change from old to new. Old 200 and new 250 gives 0.25, shown as +25.00%. A missing
    ''' value or an old value of zero yields DBNull instead of a division.
    ''' </summary>
    Private Shared Function GetDifference(ByVal oldValue As Object, ByVal newValue As Object) As Object
        If oldValue Is Nothing OrElse Convert.IsDBNull(oldValue) OrElse newValue Is Nothing OrElse Convert.IsDBNull(newValue) Then
            Return DBNull.Value
        End If

        Dim o As Decimal = DirectCast(oldValue, Decimal)
        If o = 0 Then Return DBNull.Value

        Dim n As Decimal = DirectCast(newValue, Decimal)
        Return (n - o) / o
    End Function

    ''' <summary>
    ''' With ansatz23Only only the Ansatz2..Ansatz3 columns of the totals table are recalculated;
    ''' otherwise Ansatz0..Ansatz3. With Ansatz0 at 1 and Ansatz3 at 4, that is 4 columns, or 2 when
    ''' Ansatz2 sits at 3. Totals columns outside that range keep their earlier values.
    ''' </summary>
    Private Sub ComputeTotals(ByVal ansatz23Only As Boolean)
        Dim baseColumnAnsatz0 As Integer = BaseData.AnsatzerfassungSelect.Columns.IndexOf("Ansatz0")
        Dim sumColumnAnsatz0 As Integer = SumData.Total.Columns.IndexOf("Ansatz0")
        Dim sumColumnFirst As Integer
        If ansatz23Only Then
            sumColumnFirst = SumData.Total.Columns.IndexOf("Ansatz2")
        Else
            sumColumnFirst = sumColumnAnsatz0
        End If
        Dim columns As Integer = SumData.Total.Columns.IndexOf("Ansatz3") - sumColumnFirst + 1
        Dim haushaltsstelleSum(columns - 1) As Decimal
        Dim subtotalComputing As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = Nothing
        Dim subtotalComputingTotal(5) As Decimal
        Dim subtotalUnterkontoComputing As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = Nothing
        Dim subtotalUnterkontoComputingTotal(5) As Decimal

        Dim einnahmen(columns - 1) As Decimal
        Dim ausgaben(columns - 1) As Decimal

        Dim haushaltsstelleMainNumber As String
        ' With no current entry the main number is empty, so the first totals row sums only rows
        ' whose main number is also empty.
        If CurrentHaushaltsstelleId.Equals(Guid.Empty) Then
            haushaltsstelleMainNumber = String.Empty
        Else
            haushaltsstelleMainNumber = GetHaushaltsstelleMainNumber(CType(BindingContext(MainView).Current, DataRowView).Row)
        End If

        ' Past-amount columns are unlocked only while subtotal rows are being written and are
        ' locked again afterwards. myIsSumming marks that same window.
        If Not myStore Is Nothing Then
            myStore.SetPastAmountColumnsReadOnly(False)
            myIsSumming = True
            ' Each subtotal row receives the sums of the detail rows that follow it up to the next
            ' subtotal of the same kind. Unterkonto and ordinary subtotals run as independent
            ' accumulators. When a new subtotal starts, the previous one is flushed and its
            ' accumulator reset. The filtered branch walks the view in its sort order; the other
            ' walks the table in row order.
            If cTotalFilteredOnly.Checked Then
                For Each v As DataRowView In MainView
                    Dim row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = CType(v.Row, AnsatzerfassungDataSet.AnsatzerfassungSelectRow)
                    If Store.IsSubtotal(row) Then
                        If Store.IsUnterkontoSubtotal(row) Then
                            SaveSubtotals(subtotalUnterkontoComputing, subtotalUnterkontoComputingTotal)
                            subtotalUnterkontoComputing = row
                            For x As Integer = 0 To subtotalComputingTotal.Length - 1
                                subtotalUnterkontoComputingTotal(x) = 0
                            Next
                        Else
                            SaveSubtotals(subtotalComputing, subtotalComputingTotal)
                            subtotalComputing = row
                            For x As Integer = 0 To subtotalComputingTotal.Length - 1
                                subtotalComputingTotal(x) = 0
                            Next
                        End If
                    Else
                        ComputeTotalsRow(baseColumnAnsatz0, sumColumnAnsatz0, sumColumnFirst, columns, haushaltsstelleMainNumber, haushaltsstelleSum, einnahmen, ausgaben, row, subtotalComputingTotal, subtotalUnterkontoComputingTotal)
                    End If
                Next
            Else
                For Each row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow In BaseData.AnsatzerfassungSelect.Rows
                    If Store.IsSubtotal(row) Then
                        If Store.IsUnterkontoSubtotal(row) Then
                            SaveSubtotals(subtotalUnterkontoComputing, subtotalUnterkontoComputingTotal)
                            subtotalUnterkontoComputing = row
                            For x As Integer = 0 To subtotalComputingTotal.Length - 1
                                subtotalUnterkontoComputingTotal(x) = 0
                            Next
                        Else
                            SaveSubtotals(subtotalComputing, subtotalComputingTotal)
                            subtotalComputing = row
                            For x As Integer = 0 To subtotalComputingTotal.Length - 1
                                subtotalComputingTotal(x) = 0
                            Next
                        End If
                    Else
                        ComputeTotalsRow(baseColumnAnsatz0, sumColumnAnsatz0, sumColumnFirst, columns, haushaltsstelleMainNumber, haushaltsstelleSum, einnahmen, ausgaben, row, subtotalComputingTotal, subtotalUnterkontoComputingTotal)
                    End If
                Next
            End If

            ' Flushes the last open subtotal of each kind, which no later subtotal row closed.
            SaveSubtotals(subtotalComputing, subtotalComputingTotal)
            SaveSubtotals(subtotalUnterkontoComputing, subtotalUnterkontoComputingTotal)

            myIsSumming = False
            myStore.SetPastAmountColumnsReadOnly(True)
        End If

        ' The table is built once with five fixed rows: the main-number sum, Einnahmen, Ausgaben,
        ' Saldo and Abweichung. The indices 0–4 below depend on that order. Later calls only
        ' relabel row 0 and overwrite values.
        With SumData.Total.Rows
            If .Count = 0 Then
                .Add(New Object() {"Summe " & haushaltsstelleMainNumber, 0D, 0D, 0D, 0D, 0D, 0D})
                .Add(New Object() {"Summe Einnahmen", 0D, 0D, 0D, 0D, 0D, 0D})
                .Add(New Object() {"Summe Ausgaben", 0D, 0D, 0D, 0D, 0D, 0D})
                .Add(New Object() {"Saldo", 0D, 0D, 0D, 0D, 0D, 0D})
                .Add(New Object() {"Abweichung", System.DBNull.Value, System.DBNull.Value, System.DBNull.Value, System.DBNull.Value, System.DBNull.Value, System.DBNull.Value})
            Else
                .Item(0).Item(0) = "Summe " & haushaltsstelleMainNumber
            End If

            For x As Integer = 0 To columns - 1
                Dim column As Integer = x + sumColumnFirst
                .Item(0).Item(column) = haushaltsstelleSum(x)
                .Item(1).Item(column) = einnahmen(x)
                .Item(2).Item(column) = ausgaben(x)
                ' Saldo is Einnahmen minus Ausgaben, so a larger expenditure gives a negative
                ' balance.
                .Item(3).Item(column) = einnahmen(x) - ausgaben(x)
            Next

            ' Abweichung compares Saldo across fixed table columns: column 3 to 5, and column 5 to
            ' 6. These positions are used directly, not looked up by name.
            .Item(4).Item(5) = GetDifference(.Item(3).Item(3), .Item(3).Item(5))
            .Item(4).Item(6) = GetDifference(.Item(3).Item(5), .Item(3).Item(6))

            ' The percentage format is applied only once the grid shows the fifth row.
            If cTotalsGrid.Rows.Count > 4 Then
                For x As Integer = 5 To 6
                    cTotalsGrid.Rows(4).Cells(x).Style.Format = "+0.00%;-0.00%"
                Next
            End If
        End With
    End Sub

    Private Shared Function NumberOfColumnStyles(ByVal grid As DataGridView) As Integer
        Return grid.Columns.Count
    End Function

    ''' <summary>
    ''' Copies the widths of the main grid's amount columns onto the totals grid, offset by the
    ''' column-count difference. With 9 main columns and 5 totals columns the offset is 4, so totals
    ''' column 1 takes main column 5's width. SumText spans the five leading main columns and is
    ''' shrunk when the total would overflow. Text 400, amounts 320, headers 40, scrollbar 17 and
    ''' grid 700 give a delta of 77 and a width of 323. A delta larger than the text width gives 0.
    ''' </summary>
    Private Sub ResizeTotals()
        With cMainGrid.Columns
            Dim cTotalsColumns As DataGridViewColumnCollection = cTotalsGrid.Columns

            Dim columnDelta As Integer = NumberOfColumnStyles(cMainGrid) - NumberOfColumnStyles(cTotalsGrid)
            Dim columnWidth As Integer
            Dim amountsWidth As Integer

            For x As Integer = ColumnNumberByMappingName(cTotalsGrid, "Ansatz0") To ColumnNumberByMappingName(cTotalsGrid, "Ansatz3")
                columnWidth = .Item(x + columnDelta).Width
                cTotalsColumns(x).Width = columnWidth
                amountsWidth += columnWidth
            Next

            columnWidth = .Item("HaushaltsstelleNummer").Width + .Item("BewirtschafterNummer").Width + .Item("VerursachendeOENummer").Width + .Item("HaushaltsstelleBezeichnung").Width + .Item("HatErlaeuterungen").Width
            Dim delta As Integer = columnWidth + amountsWidth + cTotalsGrid.RowHeadersWidth + SystemInformation.VerticalScrollBarWidth - cTotalsGrid.Width
            If delta > 0 Then
                If delta > columnWidth Then
                    columnWidth = 0
                Else
                    columnWidth -= delta
                End If
            End If
            ' Assigning only on change avoids relayout when the width is already right.
            If cTotalsColumns.Item("SumText").Width <> columnWidth Then cTotalsColumns.Item("SumText").Width = columnWidth
        End With
    End Sub

    ''' <summary>
    ''' EndEdit commits the pending cell edit before saving. The marker turns to Saved only if Save
    ''' returns normally. The cursor is restored even on failure.
    ''' </summary>
    Private Sub SaveData()
        Me.Cursor = Cursors.WaitCursor
        Try
            EndEdit()
            myStore.Save()
            cRowMarker.State = RowMarker.RowMarkerState.Saved
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Totals are computed for all amount columns before the resize reads widths and the navigator
    ''' reads the current row.
    ''' </summary>
    Private Sub RefreshData()
        ComputeTotals(False)
        ResizeTotals()
        SetNavigator()
        cRowMarker.State = RowMarker.RowMarkerState.Saved
    End Sub

    Private Shared Function TrimToMaxLength(ByVal value As String, ByVal maxLength As Integer) As String
        If value.Length <= maxLength Then Return value
        Return value.Substring(0, maxLength)
    End Function

    ''' <summary>
    ''' Each ';'-separated pattern is trimmed, cut to defaultLength, dropped if empty and
    ''' deduplicated. Padding to defaultLength + 1 with '?' guarantees the final position flushes
    ''' the last run of literal characters. Each run becomes SUBSTRING(column, 1-based start,
    ''' length) compared to the run. With start 0 and length 4, "1?34" yields SUBSTRING(col, 1, 1) =
    ''' '1' and SUBSTRING(col, 3, 2) = '34'. All runs of all patterns share one builder joined by
    ''' Or, or by And with &lt;&gt; when negate is set.
    ''' </summary>
    Private Shared Sub AddFilter(ByVal builder As ConditionBuilder, ByVal columnName As String, ByVal filterValue As String, ByVal defaultLength As Integer, ByVal negate As Boolean, ByRef currentDigitFilterStart As Integer)
        Dim index As Integer = -1
        Dim digits As String = String.Empty

        Dim conditions As New ConditionBuilder(If(negate, ConditionBuilder.ConnectingOperator.ConnectWithAnd, ConditionBuilder.ConnectingOperator.ConnectWithOr))
        For Each filter As String In filterValue.Split(";"c).Select(Function(value) TrimToMaxLength(value.Trim(), defaultLength)).Where(Function(trimmed As String) trimmed.Length > 0).Distinct()

            Dim padded As String = filter.PadRight(defaultLength + 1, "?"c)
            For x As Integer = 0 To defaultLength
                If padded.Chars(x) = "?"c Then
                    If digits.Length > 0 Then
                        conditions.AddExpression(String.Format(CultureInfo.InvariantCulture, "SUBSTRING({0}, {1}, {2}) {3} '{4}'", columnName, currentDigitFilterStart + index + 1, digits.Length, IIf(negate, "<>", "="), digits))
                        index = -1
                        digits = String.Empty
                    End If
                Else
                    If index < 0 Then
                        index = x
                        digits = CStr(padded.Chars(x))
                    Else
                        digits &= CStr(padded.Chars(x))
                    End If
                End If
            Next
        Next

        If conditions.HasCondition Then
            builder.AddExpression(conditions.ToString())
        End If
        ' The start advances by the segment length plus one separator even when no condition was
        ' added. After segments of 4 and 3, the next segment therefore begins at position 9.
        currentDigitFilterStart += defaultLength + 1
    End Sub

    ''' <summary>
    ''' Filters successive segments of HaushaltsstelleNummer, threading the running start through
    ''' ByRef so each call addresses the next segment.
    ''' </summary>
    Private Shared Sub AddFilter(ByVal builder As ConditionBuilder, ByRef currentDigitFilterStart As Integer, ByVal control As RestrictedTextBox, ByVal defaultLength As Integer, ByVal negate As Boolean)
        AddFilter(builder, "HaushaltsstelleNummer", control.Text, defaultLength, negate, currentDigitFilterStart)
    End Sub

    ''' <summary>
    ''' The column name comes from the control name: "Negative" is removed, the "cFilter" prefix is
    ''' dropped and "Nummer" is appended. So "cFilterBewirtschafterNegative" becomes
    ''' BewirtschafterNummer. Matching always starts at position 1.
    ''' </summary>
    Private Shared Sub AddFilter(ByVal builder As ConditionBuilder, ByVal control As RestrictedTextBox, ByVal defaultLength As Integer, ByVal negate As Boolean)
        AddFilter(builder, control.Name.Replace("Negative", String.Empty).Substring("cFilter".Length) & "Nummer", control.Text, defaultLength, negate, 0)
    End Sub

End Class
