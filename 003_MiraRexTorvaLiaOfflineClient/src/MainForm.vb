' Hosts one AnsatzerfassungControl bound to a Store loaded from a file, and drives opening,
' saving, save-as, reloading and closing that file from the menu. OpenFile(fileName) builds the
' Store and the control together, and CloseFile tears both down. myStore, myErfassung, the enabled
' menu items and the window title change together as one piece of state. Before an action that
' discards the current data (open, close, reload, closing the form), CheckSave offers to save
' unsaved changes and lets the user cancel. A single command-line argument opens that file at
' startup.
Imports MiraRex.TorvaLia.Ansatzerfassung
Imports MiraRex.ApplicationCreator.WinForms
Imports MiraRex.WinForms.StandardForms

Public Class MainForm

    Private Const DefaultWindowTitle As String = "SF Buchungsplan Offline"
    ''' <summary>
    ''' Set together in OpenFile and cleared together in CloseFile; both are Nothing while no file
    ''' is open.
    ''' </summary>
    Private myStore As Store
    Private myErfassung As AnsatzerfassungControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Returns False only when the user picks Cancel in the prompt. It returns True when nothing is
    ''' open, nothing changed, the user declines, or the save ran. Callers abandon their action on
    ''' False.
    ''' </summary>
    Private Function CheckSave() As Boolean
        If myErfassung Is Nothing Then
            Return True
        End If
        If myErfassung.CheckHasChangesNotSaved Then
            Select Case MessageBox.Show(Me, "Möchten Sie die Änderungen speichern?", _
                Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                Case DialogResult.Yes
                    ' Yes saves through myStore.Save directly, whereas the Save menu goes through
                    ' the control's Save command.
                    Cursor = Cursors.WaitCursor
                    Try
                        myStore.Save()
                    Finally
                        Cursor = Cursors.Default
                    End Try
                    Return True
                Case DialogResult.No
                    Return True
                Case DialogResult.Cancel
                    Return False
            End Select
        Else
            Return True
        End If
    End Function

    Private Sub EnableMenuItems(ByVal enable As Boolean)
        MenuItemSave.Enabled = enable
        MenuItemSaveAs.Enabled = enable
        MenuItemClose.Enabled = enable
        MenuItemRefresh.Enabled = enable
    End Sub

    ''' <summary>
    ''' The window title names the file being edited (opened, or saved under a new name).
    ''' </summary>
    Private Sub ShowFileNameInTitle(ByVal fileName As String)
        ' Example: "Plan.dat" gives "Plan - " followed by the default title.
        Text = System.IO.Path.GetFileNameWithoutExtension(fileName) & " - " & DefaultWindowTitle
    End Sub

    Private Sub CloseFile()
        ' Does nothing when no file is open, so OpenFile can call it unconditionally before
        ' loading.
        If Not myErfassung Is Nothing Then
            Me.Controls.Remove(myErfassung)
            myErfassung = Nothing
            myStore = Nothing
            EnableMenuItems(False)
            Text = DefaultWindowTitle
        End If
    End Sub

    ''' <summary>
    ''' Discards any open file without asking; the parameterless overload runs CheckSave before
    ''' calling this.
    ''' </summary>
    Private Sub OpenFile(ByVal fileName As String)
        CloseFile()
        Cursor = Cursors.WaitCursor
        Try
            myStore = New Store(fileName)
            myErfassung = New AnsatzerfassungControl
            ' Hides database reconnecting and Haushaltsstelle browsing, since the data comes from
            ' a local file.
            myErfassung.ReconnectToDatabaseVisible = False
            myErfassung.EditCommentsVisible = True
            myErfassung.BrowseHaushaltsstelleVisible = False
            myErfassung.Dock = DockStyle.Fill
            myErfassung.Store = myStore
            Me.Controls.Add(myErfassung)
            EnableMenuItems(True)
            ShowFileNameInTitle(fileName)
            myErfassung.CheckComments(True, False)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Each step can end the action: Cancel in the save prompt or in the file dialog leaves the
    ''' current file open.
    ''' </summary>
    Private Sub OpenFile()
        If Not CheckSave() Then
            Return
        End If
        If OpenDialog.ShowDialog(Me) <> DialogResult.OK Then
            Return
        End If
        OpenFile(OpenDialog.FileName)
    End Sub

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim args() As String = Environment.GetCommandLineArgs()
        ' GetCommandLineArgs puts the executable path at index 0, so a length of 2 means exactly
        ' one argument, taken as the file path. Any other count opens nothing.
        If args.Length = 2 Then
            OpenFile(args(1))
        End If
    End Sub

    Private Sub MainForm_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Choosing Cancel in the save prompt keeps the form open.
        e.Cancel = Not CheckSave()
    End Sub

    Private Sub MenuItemOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemOpen.Click
        OpenFile()
    End Sub

    Private Sub MenuItemSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSave.Click
        ' Returns at once when no file is open, in addition to the item being disabled then.
        If myStore Is Nothing Then
            Return
        End If
        Cursor = Cursors.WaitCursor
        Try
            myErfassung.PerformCommand(IDataDocument.DataDocumentCommand.Save, False)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub MenuItemSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSaveAs.Click
        If myStore Is Nothing OrElse SaveDialog.ShowDialog(Me) <> DialogResult.OK Then
            Return
        End If
        Cursor = Cursors.WaitCursor
        Try
            ' The store's FileName is changed before saving so the Save command writes to the
            ' chosen path. The title follows afterwards.
            myStore.FileName = SaveDialog.FileName
            myErfassung.PerformCommand(IDataDocument.DataDocumentCommand.Save, False)
            ShowFileNameInTitle(SaveDialog.FileName)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub MenuItemClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemClose.Click
        If CheckSave() Then
            CloseFile()
        End If
    End Sub

    Private Sub MenuItemQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemQuit.Click
        Me.Close()
    End Sub

    Private Sub MenuItemRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemRefresh.Click
        ' CheckSave runs first, so Cancel keeps the unsaved edits and skips the reload.
        If Not CheckSave() OrElse myStore Is Nothing Then
            Return
        End If
        Cursor = Cursors.WaitCursor
        Try
            myErfassung.PerformCommand(IDataDocument.DataDocumentCommand.Reload, False)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub MenuItemOpenInformationalWebsite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemOpenInformationalWebsite.Click
        Try
            ' Any failure to start the default handler is swallowed, which is what the
            ' SuppressMessage above covers.
            System.Diagnostics.Process.Start("https://www.product-info.example/")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub MenuItemInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemInfo.Click
        ' The build number of ProductVersion is counted as days after a fixed base date and shown
        ' as a short date in the current culture. For example, build 365 shows the base date plus
        ' 365 days.
        InfoDialog.ShowInfoDialog(Application.ProductName, _
            String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} (Programmstand {1:d})", Application.ProductVersion, New Date(2000, 1, 1).AddDays(New Version(Application.ProductVersion).Build)), Me.Icon, Me)
    End Sub

End Class
