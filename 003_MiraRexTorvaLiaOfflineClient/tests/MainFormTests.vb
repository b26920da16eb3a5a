Imports System.IO
Imports MiraRex.TorvaLia.Ansatzerfassung
Imports MiraRex.TorvaLia.OfflineClient
Imports Xunit

' The program shares one display and one message loop with every test, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts the program as AppStart.Main does and works its main window through the menus;
''' the test answers every dialog.
''' </summary>
Public Class MainFormTests
    Implements IDisposable

    ''' <summary>The test's copy of the sample file and what it saves, removed after the test.</summary>
    Private ReadOnly myFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' Tests work on a copy in their own folder, so the sample itself is never changed; the tests
    ''' that check the window title expect the name "Beispiel".
    ''' </summary>
    Private Function CopyOfSample() As String
        Dim fileName As String = Path.Combine(myFolder, "Beispiel.SFBPO")
        ' File.Copy without overwrite throws if the copy already exists, so a test can call this
        ' only once.
        File.Copy(ProgramRun.SamplePath, fileName)
        Return fileName
    End Function

    ''' <summary>
    ''' xUnit makes a new instance for each test and disposes it afterwards, so each test's folder
    ''' is deleted together with everything saved in it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(myFolder, True)
    End Sub

    ''' <summary>
    ''' Both are type names, which ProgramRun records in Dialogs for each dialog it answers, in the
    ''' order they opened.
    ''' </summary>
    Private Const CommentsWizard As String = "WizardDialog"
    Private Const SaveQuestion As String = "MessageBoxForm"

    ''' <summary>
    ''' Gives Nothing while no file is open; SingleOrDefault throws if the form ever holds more than
    ''' one such control.
    ''' </summary>
    Private Shared Function Screen(ByVal form As MainForm) As AnsatzerfassungControl
        Return form.Controls.OfType(Of AnsatzerfassungControl)().SingleOrDefault()
    End Function

    ''' <summary>Save, Save as, Close and Refresh: enabled or not.</summary>
    Private Shared Function FileCommandsEnabled(ByVal form As MainForm) As Boolean()
        ' Fixed menu positions: items 1 to 3 of the first menu and the first item of the second
        ' menu; the array keeps the order given in the summary.
        Dim file As Menu = form.Menu.MenuItems(0)
        Return {file.MenuItems(1).Enabled, file.MenuItems(2).Enabled, file.MenuItems(3).Enabled, form.Menu.MenuItems(1).MenuItems(0).Enabled}
    End Function

    ''' <summary>Datei > Öffnen with the file chosen in the dialog; the comments wizard is cancelled.</summary>
    Private Shared Sub Open(ByVal run As ProgramRun, ByVal form As MainForm, ByVal fileName As String)
        ' Both answers are queued before the click because the dialogs open modally inside
        ' PerformClick, and ProgramRun's timer hands them out in order: the file name to the file
        ' dialog, then Cancel to the comments wizard.
        run.AnswerFile(fileName)
        run.Answer(DialogResult.Cancel)
        ' The shared overload queues nothing, so only the two answers above are used.
        ProgramRun.Command(form, "Datei", "Öffnen...")
    End Sub

    ''' <summary>Opens a copy of the sample and enters a new Ansatz in it; returns the copy's name.</summary>
    Private Function OpenAndEdit(ByVal run As ProgramRun, ByVal form As MainForm, ByVal value As Decimal) As String
        Dim fileName As String = CopyOfSample()
        Open(run, form, fileName)
        Edit(form, value)
        Return fileName
    End Function

    ''' <summary>Enters a new Ansatz for the first plan year of the first row, as the grid does.</summary>
    Private Shared Sub Edit(ByVal form As MainForm, ByVal value As Decimal)
        ' Writes straight into the loaded data of the first row, which is enough to leave the open
        ' file with an unsaved change.
        Screen(form).Store.Data.AnsatzerfassungSelect(0).Ansatz2 = value
    End Sub

    Private Shared Function Ansatz2(ByVal form As MainForm) As Decimal
        Return Screen(form).Store.Data.AnsatzerfassungSelect(0).Ansatz2
    End Function

    ''' <summary>
    ''' A separate Store reads the file from disk, so the result shows what was saved, not what the
    ''' window holds.
    ''' </summary>
    Private Shared Function SavedAnsatz2(ByVal fileName As String) As Decimal
        Using store As New Store(fileName)
            store.Load()
            Return store.Data.AnsatzerfassungSelect(0).Ansatz2
        End Using
    End Function

    <Fact>
    Public Sub StartWithoutArgumentShowsTheEmptyWindow()
        Dim run As New ProgramRun
        run.Run(Sub(form)
                    Assert.Equal("SF Buchungsplan Offline", form.Text)
                    Assert.NotNull(form.Icon)
                    Assert.Null(Screen(form))
                    Assert.Equal({False, False, False, False}, FileCommandsEnabled(form))
                    ' The "&" of each mnemonic is dropped before comparing.
                    Assert.Equal({"Datei", "Ansicht", "?"}, From item As MenuItem In form.Menu.MenuItems Select item.Text.Replace("&", ""))
                End Sub)
        ' A question on closing is answered by ProgramRun without being recorded, so an empty list
        ' means no dialog opened while the script ran.
        Assert.Empty(run.Dialogs)
    End Sub

    <Fact>
    Public Sub StartWithAFileArgumentOpensItAndShowsItsComments()
        ' ProgramRun calls AppStart.Main without arguments, so the file argument needs the program
        ' started under mono as a process of its own; both paths are quoted in case they contain
        ' spaces.
        Dim start As New ProcessStartInfo("mono", """" & GetType(AppStart).Assembly.Location & """ """ & CopyOfSample() & """") With {.UseShellExecute = False}
        Using program As Process = Process.Start(start)
            Try
                Dim names As List(Of String) = Nothing
                ' Polls up to 200 times at 300 ms, about a minute, until the comments window shows
                ' up; if it never does, the loop simply ends and the assertions below fail.
                For attempt As Integer = 1 To 200
                    Threading.Thread.Sleep(300)
                    names = X11Windows.WindowNames()
                    If names.Contains("Hinweise") Then Exit For
                Next
                Assert.Contains("Beispiel - SF Buchungsplan Offline", names)
                Assert.Contains("Hinweise", names)
            Finally
                ' The comments window is never answered, so the process is killed whether the
                ' assertions pass or fail.
                program.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OpenShowsTheFileAndItsCommentsAndCancelKeepsTheOpenFile()
        Dim fileName As String = CopyOfSample()
        Dim run As New ProgramRun
        run.Run(Sub(form)
                    Open(run, form, fileName)
                    Assert.Equal("Beispiel - SF Buchungsplan Offline", form.Text)
                    Assert.Equal({True, True, True, True}, FileCommandsEnabled(form))
                    Assert.True(Screen(form).Store.Data.AnsatzerfassungSelect.Count > 0)
                    Dim opened As AnsatzerfassungControl = Screen(form)
                    Edit(form, 1D)
                    ' The queued Cancel goes to the first dialog that opens, which is the save
                    ' question for the unsaved edit, so no file dialog follows.
                    run.Command(form, DialogResult.Cancel, "Datei", "Öffnen...")
                    ' The same control instance shows the file was neither closed nor reopened.
                    Assert.Same(opened, Screen(form))
                    Assert.Equal(1D, Ansatz2(form))
                End Sub)
        ' File dialog and comments wizard from the first Open, then the save question from the
        ' second.
        Assert.Equal({"DialogForm", CommentsWizard, SaveQuestion}, run.Dialogs)
    End Sub

    <Fact>
    Public Sub SaveWritesTheChangesToTheFile()
        Dim fileName As String = Nothing
        Dim run As New ProgramRun
        run.Run(Sub(form)
                    fileName = OpenAndEdit(run, form, 4711D)
                    ' Saving an already named file opens no dialog, so no answer is queued.
                    ProgramRun.Command(form, "Datei", "Speichern")
                    Assert.False(Screen(form).CheckHasChangesNotSaved())
                End Sub)
        Assert.Equal(4711D, SavedAnsatz2(fileName))
    End Sub

    <Fact>
    Public Sub SaveAsWritesToTheNewPathWhichLaterSavesUse()
        Dim fileName As String = Nothing
        Dim newName As String = Nothing
        Dim run As New ProgramRun
        run.Run(Sub(form)
                    fileName = OpenAndEdit(run, form, 100D)
                    ' The new file sits in the test's folder, so Dispose removes it too.
                    newName = Path.Combine(Path.GetDirectoryName(fileName), "Kopie.SFBPO")
                    run.AnswerFile(newName)
                    ProgramRun.Command(form, "Datei", "Speichern unter...")
                    Assert.Equal(100D, SavedAnsatz2(newName))
                    Edit(form, 200D)
                    ' This Save must write to the Save as path; the last assertion checks that the
                    ' first copy is still byte for byte the sample.
                    ProgramRun.Command(form, "Datei", "Speichern")
                End Sub)
        Assert.Equal(200D, SavedAnsatz2(newName))
        Assert.Equal(File.ReadAllBytes(ProgramRun.SamplePath), File.ReadAllBytes(fileName))
    End Sub

    <Fact>
    Public Sub CloseAsksThenRemovesTheScreen()
        Dim fileName As String = Nothing
        Dim run As New ProgramRun
        run.Run(Sub(form)
                    fileName = OpenAndEdit(run, form, 1D)
                    ' No discards the edit, as the comparison of the file with the sample
                    ' afterwards shows.
                    run.Command(form, DialogResult.No, "Datei", "Schließen")
                    Assert.Null(Screen(form))
                    Assert.Equal("SF Buchungsplan Offline", form.Text)
                    Assert.Equal({False, False, False, False}, FileCommandsEnabled(form))
                End Sub)
        Assert.Equal(SaveQuestion, run.Dialogs.Last())
        Assert.Equal(File.ReadAllBytes(ProgramRun.SamplePath), File.ReadAllBytes(fileName))
    End Sub

    <Fact>
    Public Sub QuitAsksAndCancelKeepsTheWindowOpen()
        Dim run As New ProgramRun
        Dim closed As Boolean
        run.Run(Sub(form)
                    AddHandler form.FormClosed, Sub() closed = True
                    OpenAndEdit(run, form, 1D)
                    ' Cancel at the save question stops the quit, so the window stays open with
                    ' its file.
                    run.Command(form, DialogResult.Cancel, "Datei", "Beenden")
                    Assert.False(closed)
                    Assert.True(form.Visible)
                    Assert.NotNull(Screen(form))
                End Sub)
        Assert.Equal(SaveQuestion, run.Dialogs.Last())
        ' Set only once ProgramRun closes the window after the script and answers that save
        ' question No.
        Assert.True(closed)
    End Sub

    <Fact>
    Public Sub RefreshAsksThenReloadsTheFile()
        Dim run As New ProgramRun
        run.Run(Sub(form)
                    Dim fileName As String = OpenAndEdit(run, form, 1D)
                    ' No discards the edit, so the reloaded value must equal the one on disk and
                    ' nothing is left unsaved.
                    run.Command(form, DialogResult.No, "Ansicht", "Aktualisieren")
                    Assert.Equal(SavedAnsatz2(fileName), Ansatz2(form))
                    Assert.False(Screen(form).CheckHasChangesNotSaved())
                End Sub)
        Assert.Equal(SaveQuestion, run.Dialogs.Last())
    End Sub

    <Fact>
    Public Sub InfoShowsVersionAndBuildDate()
        Dim run As New ProgramRun
        Dim texts As New List(Of String)
        ' Collects the text of every control in the Info dialog before closing it with OK.
        run.AnswerWith(Sub(dialog)
                           texts.AddRange(From c As Control In dialog.Controls Select c.Text)
                           dialog.DialogResult = DialogResult.OK
                       End Sub)
        run.Run(Sub(form) ProgramRun.Command(form, "?", "Info..."))
        Assert.Equal("InfoDialog", run.Dialogs.Single())
        ' The build date is the day the program file was written.
        Dim program As Reflection.Assembly = GetType(AppStart).Assembly
        ' The date is written in the current culture's short date pattern ("d").
        Assert.Contains(program.GetName().Version.ToString() & " (Programmstand " & File.GetLastWriteTime(program.Location).ToString("d") & ")", texts)
    End Sub

    <Fact>
    Public Sub InformationalWebsiteFailsQuietlyWithoutABrowser()
        Dim run As New ProgramRun
        run.Run(Sub(form)
                    ' Without a browser the command must neither open a dialog nor close the
                    ' window, which the empty Dialogs list also confirms.
                    ProgramRun.Command(form, "?", "SF Buchungsplan und Budgetierung Online...")
                    Assert.True(form.Visible)
                End Sub)
        Assert.Empty(run.Dialogs)
    End Sub

End Class
