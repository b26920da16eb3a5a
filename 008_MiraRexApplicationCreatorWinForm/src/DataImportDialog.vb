' Hosts a dialog in which the user enters field values and then starts a DataImporterBase import,
' showing its progress in a log tab and its failures in an errors tab. Subclasses add fields in
' FillFieldEntry, which runs during construction before the entry controls are built. The OK click
' runs the import synchronously on the UI thread. The importer's events feed the logger and error
' list and pump messages so the form stays responsive. The myIsImporting flag lets FormClosing
' tell whether an import is in progress.
Imports System.Text

Public Class DataImportDialog

    Public Event ImportStarting As EventHandler

    Private myIsImporting As Boolean

    Private WithEvents myImporter As DataImporterBase

    Protected Sub OnImportStarting()
        RaiseEvent ImportStarting(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Errors go both to the running log and to the separate errors list, so the errors tab holds
    ''' only failures.
    ''' </summary>
    Private Sub LogError(ByVal message As String)
        CLogger.LogMessage(message)
        CErrors.Items.Add(message)
    End Sub
    ''' <summary>
    ''' Example: a 400-pixel form whose field entry is 200 high but prefers 250 gives 450.
    ''' </summary>
    Private Function PreferredHeight() As Integer
        Return Me.Height + CFieldEntry.PreferredHeight - CFieldEntry.Height
    End Function

#Region " Field entry control "

    Private Function PreferredWidth() As Integer
        Return Me.Width + CFieldEntry.PreferredWidth - CFieldEntry.Width
    End Function

    ''' <summary>
    ''' The shortcut generator is handed over before the fields are filled and the controls are
    ''' created. Shortcut finding starts only once the controls exist.
    ''' </summary>
    Private Sub InitializeFieldEntry()
        CFieldEntry.ShortcutGenerator = MyBase.ShortcutGenerator
        FillFieldEntry()
        CFieldEntry.CreateEntryControls(ControlUsage.UnboundDialog, False, False, False, False)
        MyBase.ShortcutGenerator.StartFindingShortcuts()
    End Sub

#End Region

#Region " Copy to clipboard "

    Private Sub CopyCurrentTabToClipboard()
        If CTabs.SelectedTab Is CTabLog Then
            CLogger.CopyLogToClipboard()
        ElseIf CTabs.SelectedTab Is CTabErrors Then
            Dim buildString As New StringBuilder
            ' Messages are joined with newlines; an empty list leaves the clipboard untouched.
            For Each errorMessage As String In CErrors.Items
                If buildString.Length > 0 Then buildString.Append(Environment.NewLine)
                buildString.Append(errorMessage)
            Next
            If buildString.Length > 0 Then Clipboard.SetText(buildString.ToString)
        End If
    End Sub

#End Region

#Region " Event handlers "

    Private Sub DataImportDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Height only ever grows here, while width is always set to the preferred value and may
        ' shrink.
        If Me.PreferredHeight > Me.Height Then
            Me.Height = Me.PreferredHeight
        End If
        Me.Width = Me.PreferredWidth
    End Sub

    Private Sub DataImportDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This handler never cancels the close. If the importer has not already aborted, it asks
        ' whether to abort and calls Abort on yes.
        If myIsImporting Then
            If Not myImporter.Aborted AndAlso _
                MessageBox.Show(Me, "Soll der Import abgebrochen werden?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                myImporter.Abort()
            End If
        End If
    End Sub

#End Region

    Private Sub CTabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CTabs.SelectedIndexChanged
        ' The field entry tab has nothing to copy, so the copy button is disabled there.
        CCopy.Enabled = (Not CTabs.SelectedTab Is CTabFieldEntry)
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Private Sub COKButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles COKButton.Click
        ' Fehlermeldungen fangen, nicht an aufrufenden Code weitergeben!
        ' Rücknahme geschieht aber schon im Importer-Objekt
        If CFieldEntry.CheckValues Then
            ' Disabling the fields and OK keeps a second import from starting while ImportData
            ' runs.
            CCancelButton.Focus()
            CFieldEntry.Enabled = False
            COKButton.Enabled = False
            myIsImporting = True
            CTabs.SelectedTab = CTabLog
            Try
                Me.OnImportStarting()
                myImporter.ImportData()
                CLogger.LogMessage("Import beendet.")
                myIsImporting = False
            Catch ex As Exception
                myIsImporting = False
                LogError("*** FEHLER *** " & ex.Message)
                CLogger.LogMessage("Alle bereits vorgenommenen Änderungen wurden erfolgreich zurückgenommen.")
            Finally
                CLogger.AllActionsFinished()
            End Try
            ' After any attempt the cancel button only closes the dialog, since OK stays disabled.
            CCancelButton.Text = "Schließen"
        End If
    End Sub

    Private Sub CCancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCancelButton.Click
        MyBase.Close()
    End Sub

    Private Sub CCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCopy.Click
        CopyCurrentTabToClipboard()
    End Sub

    Private Sub myImporter_ActionStarted(ByVal sender As Object, ByVal e As MiraRex.ApplicationCreator.DataImporterBase.MessageEventArgs) Handles myImporter.ActionStarted
        CLogger.ActionStarted(e.Message)
        ' ImportData blocks the UI thread, so DoEvents lets the log repaint and lets Cancel and
        ' close clicks through during the import.
        Application.DoEvents()
    End Sub

    Private Sub myImporter_LogMessage(ByVal sender As Object, ByVal e As MiraRex.ApplicationCreator.DataImporterBase.MessageEventArgs) Handles myImporter.LogMessage
        CLogger.LogMessage(e.Message)
        Application.DoEvents()
    End Sub

    Private Sub myImporter_ErrorMessage(ByVal sender As Object, ByVal e As MiraRex.ApplicationCreator.DataImporterBase.MessageEventArgs) Handles myImporter.ErrorMessage
        LogError(e.Message)
        Application.DoEvents()
    End Sub

    Private Sub myImporter_ActionFinished(ByVal sender As Object, ByVal e As System.EventArgs) Handles myImporter.ActionFinished
        CLogger.ActionFinished()
        Application.DoEvents()
    End Sub

    Protected Overridable Sub FillFieldEntry()
        ' Leerer Code, der ggf. überschrieben werden kann
    End Sub

    ''' <summary>
    ''' myImporter stays Nothing here until Importer is set, which has to happen before OK is
    ''' clicked.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist erforderlich für den Windows Form-Designer.
        InitializeComponent()

        InitializeFieldEntry()
    End Sub
    Public Sub New(ByVal importer As DataImporterBase)
        MyBase.New()

        If importer Is Nothing Then Throw New ArgumentNullException("importer")
        ' The importer is stored before InitializeFieldEntry, so a FillFieldEntry override can
        ' already read it.
        myImporter = importer
        'Dieser Aufruf ist erforderlich für den Windows Form-Designer.
        InitializeComponent()

        InitializeFieldEntry()
    End Sub

    Public Property Importer() As DataImporterBase
        Get
            Return myImporter
        End Get
        Set(ByVal value As DataImporterBase)
            If value Is Nothing Then Throw New ArgumentNullException("Importer")
            myImporter = value
        End Set
    End Property

End Class
