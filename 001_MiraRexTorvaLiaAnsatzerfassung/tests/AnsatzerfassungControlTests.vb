Imports System.IO
Imports MiraRex.ApplicationCreator.WinForms
Imports Xunit

''' <summary>
''' Drives AnsatzerfassungControl through its named child controls. Helpers open a file into the
''' control, list the shown rows, find rows and sum totals; tests that save work on a copy of the
''' sample file.
''' </summary>
Public Class AnsatzerfassungControlTests

    <Fact>
    Public Sub LoadsAFileAndShowsItsRowsAndTotals()
        ' The sample file loads with 12 rows; a freshly loaded control reports no unsaved changes.
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            Dim rows = Shown(erfassung)
            Assert.Equal(12, rows.Count)
            Assert.Equal("01.0200.00.1100.000000", rows(0).HaushaltsstelleNummer)
            Assert.Equal("Ansatz 2027", Find(Of DataGridView)(erfassung, "cMainGrid").Columns("Ansatz2").HeaderText)
            Assert.Equal("Ist-Ergebnisse, Planvarianten Haushalt 2025/2026/Entwurf 2027/2028", Find(Of Label)(erfassung, "cPlanvariantenBezeichnungen").Text)
            Assert.False(erfassung.CheckHasChangesNotSaved())

            ' Income and spending of the plan years, over all rows.
            Assert.Equal(291500D, Total(erfassung, 1, "Ansatz2"))
            ' Group 1 is income and group 2 is spending. The full-file totals here are the
            ' baseline for the filter and copy tests below.
            Assert.Equal(849300D, Total(erfassung, 2, "Ansatz2"))
            Assert.Equal(440400D, Total(erfassung, 2, "Ansatz3"))

            ' Totals follow the filter only while "nur die angezeigten" is chosen.
            Find(Of TextBox)(erfassung, "cFilterSachbuchteil").Text = "02"
            ' A Sachbuchteil filter of 02 narrows the spending total for Ansatz2 from 849300 to
            ' 150000. Choosing cTotalAll brings back 849300 although the filter is still set.
            Assert.Equal(150000D, Total(erfassung, 2, "Ansatz2"))
            Find(Of RadioButton)(erfassung, "cTotalAll").Checked = True
            Assert.Equal(849300D, Total(erfassung, 2, "Ansatz2"))
        End Using
    End Sub

    <Fact>
    Public Sub EditedAnsaetzeAreSavedAndLoadedAgainAsChanged()
        ' Works on a copy, so saving leaves the sample file unchanged for the other tests.
        OnCopyOfSample(
            Sub(fileName)
                Using erfassung As AnsatzerfassungControl = Open(fileName)
                    MakeCurrent(erfassung, "01.2110.00.5400.000000", "Ansatz3")
                    Dim grid As DataGridView = Find(Of DataGridView)(erfassung, "cMainGrid")
                    ' 75000.4 is entered so that reloading can show it rounded to 75000.
                    grid.CurrentCell.Value = 75000.4D
                    MakeCurrent(erfassung, "01.2110.00.5400.000000", "Ansatz2")
                    grid.CurrentCell.Value = 71000D
                    ' After saving, the control reports no unsaved changes, yet the row is still
                    ' Modified once the file is opened again.
                    erfassung.PerformCommand(IDataDocument.DataDocumentCommand.Save, False)
                    Assert.False(erfassung.CheckHasChangesNotSaved())
                End Using

                Using erfassung As AnsatzerfassungControl = Open(fileName)
                    Dim edited = Row(erfassung, "01.2110.00.5400.000000")
                    ' An entered Ansatz is rounded to whole euros; the row stays changed for a later database save.
                    Assert.Equal(75000D, edited.Ansatz3)
                    Assert.Equal(71000D, edited.Ansatz2)
                    Assert.Equal(DataRowState.Modified, edited.RowState)
                    Find(Of RadioButton)(erfassung, "cFilterChanged").Checked = True
                    ' cFilterChanged then shows exactly the one edited row.
                    Assert.Equal({"01.2110.00.5400.000000"}, Shown(erfassung).Select(Function(r) r.HaushaltsstelleNummer))
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub SubtotalRowsComeAndGoAndAreNotSaved()
        OnCopyOfSample(
            Sub(fileName)
                Using erfassung As AnsatzerfassungControl = Open(fileName)
                    Dim subtotals = Find(Of CheckBox)(erfassung, "cIncludeSubtotalRows")
                    subtotals.Checked = True
                    ' One per Sachbuchteil.Gliederung.Objekt.Gruppierung (11) and one per Unterkonto (12).
                    Assert.Equal(35, Shown(erfassung).Count)
                    Assert.Equal(279300D, Row(erfassung, "01.0200.00.4100 gesamt").Ansatz2)
                    erfassung.PerformCommand(IDataDocument.DataDocumentCommand.Save, False)
                    ' Saving keeps the subtotal rows on screen; unchecking the box removes them
                    ' again, back to 12.
                    Assert.Equal(35, Shown(erfassung).Count)
                    subtotals.Checked = False
                    Assert.Equal(12, Shown(erfassung).Count)
                End Using
                Using store As New Store(fileName)
                    store.Load()
                    ' Reading the saved file through Store alone finds only the 12 real rows, so
                    ' subtotals are not written.
                    Assert.Equal(12, store.Data.AnsatzerfassungSelect.Count)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub FiltersShowTheRowsTheyName()
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            ' Short lambdas for counting shown rows, setting a check box and choosing a radio
            ' button.
            Dim count = Function() Shown(erfassung).Count
            Dim check = Sub(name As String, value As Boolean) Find(Of CheckBox)(erfassung, name).Checked = value
            Dim radio = Sub(name As String) Find(Of RadioButton)(erfassung, name).Checked = True
            ' Hiding null rows drops one of the 12 rows. Every count below starts from these 11.
            check("cFilterNullRows", False)
            Assert.Equal(11, count())
            ' The radio buttons exclude each other; cFilterAll undoes cFilterOpen and
            ' cFilterChanged before the next check.
            radio("cFilterOpen")
            Assert.Equal(4, count())
            radio("cFilterChanged")
            Assert.Equal(0, count())
            radio("cFilterAll")
            check("cFilterAnsatzSmallerErgebnis", True)
            Assert.Equal(7, count())
            check("cFilterAnsatzSmallerErgebnis", False)

            ' Each tuple names a text box, a pattern (semicolon lists and question-mark
            ' placeholders among them) and the expected row count. Negative boxes remove the rows
            ' that match.
            For Each pattern In {Tuple.Create("cFilterSachbuchteil", "02", 1), Tuple.Create("cFilterGliederung", "0200;4640", 6),
                                Tuple.Create("cFilterGruppierung", "5???", 4), Tuple.Create("cFilterUnterkonto", "000001", 1),
                                Tuple.Create("cNegativeFilterSachbuchteil", "01", 1), Tuple.Create("cNegativeFilterGruppierung", "1???", 8),
                                Tuple.Create("cFilterVerursachendeOENummer", "3.1", 3), Tuple.Create("cFilterVerursachendeOENummer", "1.2.", 4),
                                Tuple.Create("cFilterKostenstelle", "21", 3), Tuple.Create("cFilterKostentraeger", "0301", 2)}
                Dim box As TextBox = Find(Of TextBox)(erfassung, pattern.Item1)
                box.Text = pattern.Item2
                ' On failure the message names the box, the pattern and the actual count.
                Assert.True(pattern.Item3 = count(), pattern.Item1 & " " & pattern.Item2 & ": " & count())
                ' Each box is cleared before the next pattern so filters never combine; the count
                ' afterwards is back at 11.
                box.Text = String.Empty
            Next
            Assert.Equal(11, count())

            Dim bewirtschafter = Find(Of ComboBox)(erfassung, "cFilterBewirtschafter")
            Dim notBewirtschafter = Find(Of ComboBox)(erfassung, "cNegativeFilterBewirtschafter")
            ' The items are "alle", "leere" and then the Bewirtschafter values, so index 3 picks
            ' "20" and index 1 picks the empty one.
            Assert.Equal({"alle", "leere", "10", "20", "30", "40"}, bewirtschafter.Items.Cast(Of String)())
            bewirtschafter.SelectedIndex = 3
            Assert.Equal(3, count())
            bewirtschafter.SelectedIndex = 1
            Assert.Equal(1, count())
            bewirtschafter.SelectedIndex = 0
            notBewirtschafter.SelectedIndex = 3
            ' Excluding "20" leaves 11 − 3 = 8 rows; excluding the empty Bewirtschafter leaves 11
            ' − 1 = 10.
            Assert.Equal(8, count())
            notBewirtschafter.SelectedIndex = 1
            Assert.Equal(10, count())
        End Using
    End Sub

    <Fact>
    Public Sub ErlaeuterungenAreShownAndCopiedIntoTheFirstPlanYear()
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            Dim panel = Find(Of Control)(erfassung, "CErlaeuterungenPanel")
            ' The check box switches the Erläuterungen panel's visibility both ways.
            Find(Of CheckBox)(erfassung, "CShowErlaeuterungen").Checked = False
            Assert.False(panel.Visible)
            Find(Of CheckBox)(erfassung, "CShowErlaeuterungen").Checked = True
            Assert.True(panel.Visible)
            MakeCurrent(erfassung, "01.2110.00.5000.000000")
            Assert.Equal("Fenster Altbau", Find(Of TextBox)(erfassung, "CErlaeuterung1").Text)

            MakeCurrent(erfassung, "01.0200.00.1100.000000")
            ' The copy for the current row fills Erlaeuterung2 of that row.
            Find(Of Button)(erfassung, "CCopyErlaeuterungenCurrent").PerformClick()
            Assert.Equal("Gebührensatzung ab 1.1.2026", Row(erfassung, "01.0200.00.1100.000000").Erlaeuterung2)

            ' All visible rows, without overwriting filled ones; read-only rows stay as they are.
            AnswerNextDialog(Sub(dialog) dialog.DialogResult = DialogResult.No)
            Find(Of Button)(erfassung, "CCopyErlaeuterungenAllVisible").PerformClick()
            Assert.Equal("Ersatz Kopierer", Row(erfassung, "01.0200.00.5200.000000").Erlaeuterung2)
            Assert.Equal("2. Bauabschnitt", Row(erfassung, "02.6300.00.9500.000000").Erlaeuterung2)
            Assert.Equal("Malerarbeiten Flure", Row(erfassung, "01.2110.00.5000.000000").Erlaeuterung2)
            Assert.True(Row(erfassung, "01.6300.00.5100.000000").IsErlaeuterung2Null())
            Assert.True(erfassung.CheckHasChangesNotSaved())
        End Using
    End Sub

    <Fact>
    Public Sub CopiesAllRowsToTheClipboard()
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            ' Although only Sachbuchteil 02 is shown, the copy gives 13 lines, a header plus all
            ' 12 rows.
            Find(Of TextBox)(erfassung, "cFilterSachbuchteil").Text = "02"
            Find(Of Button)(erfassung, "CCopy").PerformClick()
            Dim lines() As String = Clipboard.GetText().Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            Assert.Equal(13, lines.Length)
            Assert.StartsWith("Haushaltsstelle" & vbTab & "BEW" & vbTab & "V. OE" & vbTab & "Bezeichnung", lines(0))
            Assert.EndsWith("Erläuterung 2028", lines(0))
            Assert.Contains(vbTab & "Unterhaltung der Schulgebäude" & vbTab, lines(6))
            ' Each row line ends with a tab after its last Erläuterung.
            Assert.EndsWith("Dachsanierung Turnhalle" & vbTab & "Fenster Altbau" & vbTab & "Malerarbeiten Flure" & vbTab, lines(6))
        End Using
    End Sub

    <Fact>
    Public Sub CopiesTheFirstPlanYearIntoTheSecond()
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            MakeCurrent(erfassung, "01.0200.00.4100.000000")
            Find(Of Button)(erfassung, "CCopyValue").PerformClick()
            ' Processes pending window messages, so the effect of the click is done before the row
            ' is checked.
            Application.DoEvents()
            Assert.Equal(271000D, Row(erfassung, "01.0200.00.4100.000000").Ansatz3)
            Assert.True(erfassung.CheckHasChangesNotSaved())
            ' The spending total grows by exactly 271000, so that row's Ansatz3 was empty or zero
            ' before the copy.
            Assert.Equal(440400D + 271000D, Total(erfassung, 2, "Ansatz3"))
        End Using
    End Sub

    <Fact>
    Public Sub TheFontSizeIsKeptPerWorkstation()
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            ' Index 6 is the 12 pt entry. Opening a second control shows that the size was kept;
            ' index 2 is chosen before closing, and that is the size left stored.
            Find(Of ComboBox)(erfassung, "CFontSize").SelectedIndex = 6
            Assert.Equal(12.0F, Find(Of DataGridView)(erfassung, "cMainGrid").Font.Size)
        End Using
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            Assert.Equal("12 pt", Find(Of ComboBox)(erfassung, "CFontSize").Text)
            Assert.Equal(12.0F, Find(Of DataGridView)(erfassung, "cMainGrid").Font.Size)
            Find(Of ComboBox)(erfassung, "CFontSize").SelectedIndex = 2
        End Using
    End Sub

    <Fact>
    Public Sub RefusesAFileOfAnotherVersionAndAMissingFile()
        Dim fileName As String = Path.GetTempFileName()
        Try
            ' A run written with version 8 is refused by Store, which expects version 9; the
            ' message names both numbers.
            SampleFile.WriteRun(SampleFile.CreateRun(8), fileName)
            Dim erfassung As New AnsatzerfassungControl
            Dim refused = Assert.Throws(Of ArgumentException)(Sub() erfassung.Store = New Store(fileName))
            Assert.Equal("Die gespeicherte Datei kann nicht geladen werden, weil sie die Versionsnummer 8 anstatt wie erwartet 9 trägt.", refused.Message)
            erfassung.Dispose()
        Finally
            File.Delete(fileName)
        End Try
        ' The temp file is deleted by now, so constructing a Store on the missing file throws
        ' ArgumentException too.
        Assert.Throws(Of ArgumentException)(Sub()
                                                  Dim store As New Store(fileName)
                                              End Sub)
    End Sub

    <Fact>
    Public Sub PreviewsThePrintOfTheShownRows()
        ' Without a printer the preview shows a message box instead (here: cupsd with a cups-pdf printer).
        Assert.True(New Drawing.Printing.PrinterSettings().IsValid, "no printer installed")
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            Find(Of TextBox)(erfassung, "cFilterGliederung").Text = "2110"
            Dim pages As Integer
            ' The dialog handler renders the preview's document with a PreviewPrintController and
            ' counts its pages. The rows of Gliederung 2110 fit on one page.
            AnswerNextDialog(Sub(dialog)
                                 ' The pages as the preview renders them.
                                 Dim document = DirectCast(dialog, PrintPreviewDialog).Document
                                 Dim controller As New Drawing.Printing.PreviewPrintController
                                 document.PrintController = controller
                                 document.Print()
                                 pages = controller.GetPreviewPageInfo().Length
                                 dialog.Close()
                             End Sub)
            Find(Of Button)(erfassung, "cPrint").PerformClick()
            Assert.Equal(1, pages)
        End Using
    End Sub

    <Fact>
    Public Sub TheGrowthWizardRaisesTheShownAnsaetze()
        Using erfassung As AnsatzerfassungControl = Open(SampleFile.SamplePath)
            Find(Of TextBox)(erfassung, "cFilterGliederung").Text = "2110;6300"
            ' The wizard is finished with Percent 10 and Year3. Only the rows shown by the
            ' 2110;6300 filter are raised.
            AnswerNextDialog(Sub(dialog) FinishWizard(dialog, "Percent", 10D, "Year3", False))
            Find(Of Button)(erfassung, "CCalculate").PerformClick()
            Assert.Equal(99000D, Row(erfassung, "01.2110.00.1710.000000").Ansatz2)
            Assert.Equal(92000D, Row(erfassung, "01.2110.00.1710.000000").Ansatz3)
            Assert.Equal(165000D, Row(erfassung, "02.6300.00.9500.000000").Ansatz2)
            ' Read-only and hidden rows keep their Ansätze.
            Assert.Equal(220000D, Row(erfassung, "01.6300.00.5100.000000").Ansatz2)
            Assert.Equal(13500D, Row(erfassung, "01.0200.00.1100.000000").Ansatz2)
            Assert.True(erfassung.CheckHasChangesNotSaved())
            ' The income total for Ansatz2 is 99000 with the filter still set, since totals follow
            ' the shown rows by default.
            Assert.Equal(99000D, Total(erfassung, 1, "Ansatz2"))
        End Using
    End Sub

    <Fact>
    Public Sub TheCommentsWizardShowsTheOutgoingCommentAndKeepsTheAnswer()
        OnCopyOfSample(
            Sub(fileName)
                Using erfassung As AnsatzerfassungControl = Open(fileName)
                    Dim shownComment As String = Nothing
                    AnswerNextDialog(Sub(dialog)
                                         ' The only read-only TextBox in the wizard is the
                                         ' outgoing comment, so its text is what the user sees.
                                         shownComment = AllControls(dialog).OfType(Of TextBox)().First(Function(box) box.ReadOnly).Text
                                         FinishWizard(dialog, "IncomingComment", "Eingetragen.")
                                     End Sub)
                    ' CheckComments opens the comments wizard. The answer then becomes an unsaved
                    ' change in the Store.
                    erfassung.CheckComments(True, False)
                    Assert.Equal(erfassung.Store.OutgoingComment, shownComment)
                    Assert.Equal("Eingetragen.", erfassung.Store.IncomingComment)
                    Assert.True(erfassung.CheckHasChangesNotSaved())
                    erfassung.PerformCommand(IDataDocument.DataDocumentCommand.Save, False)
                End Using
                ' Reloading the saved copy through Store shows that the answer was written to the
                ' file.
                Using store As New Store(fileName)
                    store.Load()
                    Assert.Equal("Eingetragen.", store.IncomingComment)
                End Using
            End Sub)
    End Sub

End Class
