' An MDI child window that runs an ad hoc analysis query through an embedded execution control and
' offers Reload and Copy to the host through IDataDocument. ShowQuery creates the window, numbers
' it if another such window is open, attaches it to the main form, and only then assigns the
' query. Assigning the query starts the first reload. Reload disables the buttons while the
' control executes, restores them afterwards and raises AvailableCommandsChanged so the host asks
' CommandAvailable again. The Reload button's Enabled state also acts as a busy flag that blocks
' closing.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.WinForms
Imports MiraRex.Utilities

Public Class AdHocAnalysisQueryExecutionForm
    Inherits StandardForms.PersistentAppearanceForm
    Implements IDataDocument

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        Me.ScaleFormToScaleFactor()
    End Sub

    ''' <summary>
    ''' Wird ausgelöst, wenn etwas geschehen ist, was dazu führen kann, dass die Verfügbarkeit der Kommandos, die von
    ''' IDataDocument.CommandAvailable() abgefragt werden kann, geändert wird.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")>
    Public Event AvailableCommandsChanged As EventHandler _
     Implements IDataDocument.AvailableCommandsChanged

    ''' <summary>
    ''' Löst das Ereignis AvailableCommandsChanged aus.
    ''' </summary>
    Protected Sub OnAvailableCommandsChanged()
        RaiseEvent AvailableCommandsChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Lädt die Daten neu.
    ''' </summary>
    Private Sub Reload()
        ' While Reload is disabled, FormClosing cancels any attempt to close the window.
        Me.CReload.Enabled = False
        Me.CCopy.Enabled = False

        ' Alle Cache-Tabellen löschen, damit die neuesten Daten abgerufen werden.
        DefaultObjects.ApplicationDescription.Database.InvalidateDynamicFieldCaches()

        ' Finally restores the buttons even if Execute throws; without it Reload would stay
        ' disabled and the window could never be closed.
        Try
            Me.CAdHocAnalysisQueryExecutionControl.Execute()
        Finally
            Me.CReload.Enabled = True
            ' Copy is enabled only if the control reports copyable content after execution.
            Me.CCopy.Enabled = Me.CAdHocAnalysisQueryExecutionControl.CanCopy
            Me.OnAvailableCommandsChanged()
        End Try
    End Sub

    ''' <summary>
    ''' Kopiert den aktuellen Inhalt des Formulars in die Zwischenablage.
    ''' </summary>
    Private Sub Copy()
        Me.CAdHocAnalysisQueryExecutionControl.CopyToClipboard()
    End Sub

    Private Sub CReload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CReload.Click
        Me.Reload()
    End Sub

    Private Sub CCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CCopy.Click
        Me.Copy()
    End Sub

    Protected Overrides ReadOnly Property PersistedAppearanceKey() As String
        Get
            Return "AdHocAnalysisQueryExecutionFormPersistedAppearance"
        End Get
    End Property

    ''' <summary>
    ''' Überprüft, ob das angegebene Kommando im Formular zur Zeit ausgeführt werden kann.
    ''' </summary>
    Public ReadOnly Property CommandAvailable(ByVal command As IDataDocument.DataDocumentCommand) As Boolean _
     Implements IDataDocument.CommandAvailable
        Get
            Select Case command
                Case IDataDocument.DataDocumentCommand.Reload
                    ' Reload is offered only once a query has been assigned.
                    Return Me.CAdHocAnalysisQueryExecutionControl.QueryDefinition IsNot Nothing

                Case IDataDocument.DataDocumentCommand.Copy
                    Return Me.CAdHocAnalysisQueryExecutionControl.CanCopy

                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Führt den angegebenes Kommando im Formular aus.
    ''' </summary>
    Public Function PerformCommand(ByVal command As IDataDocument.DataDocumentCommand,
                                   ByVal askUserFirst As Boolean) As Boolean Implements IDataDocument.PerformCommand
        ' Any other command reaches End Function without a Return, so the Boolean result defaults
        ' to False.
        Select Case command
            Case IDataDocument.DataDocumentCommand.Reload
                Me.Reload()
                Return True

            Case IDataDocument.DataDocumentCommand.Copy
                Me.Copy()
                Return True
        End Select
    End Function

    Public Property Query() As QueryDefinition
        Get
            Return Me.CAdHocAnalysisQueryExecutionControl.QueryDefinition
        End Get
        Set(ByVal value As QueryDefinition)
            Me.CAdHocAnalysisQueryExecutionControl.QueryDefinition = value
            ' The live link wizard is built from the current query, so the button needs one.
            Me.CLiveLink.Enabled = value IsNot Nothing
            ' Assigning Nothing clears the control without executing anything.
            If value IsNot Nothing Then
                ' Update paints the pending invalidated areas before Reload runs, so the window is
                ' drawn during execution.
                Me.Update()
                Me.Reload()
            End If
        End Set
    End Property

    <CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")>
    Public Shared Sub ShowQuery(ByVal query As QueryDefinition)
        If query Is Nothing Then Throw New ArgumentNullException(NameOf(query))

        Dim result = New AdHocAnalysisQueryExecutionForm
        Dim mainForm As Form = ApplicationCompleter.DefaultApplicationCompleter.MainForm

        Dim anotherFormExists As Boolean
        ' This only checks whether at least one other window of this type is open, not how many.
        For Each child In mainForm.MdiChildren
            If TypeOf child Is AdHocAnalysisQueryExecutionForm Then
                anotherFormExists = True
                Exit For
            End If
        Next

        If anotherFormExists Then
            ' Example: the first window gets no suffix and sets the counter to 1. A second window
            ' opened meanwhile gets " (2)" and a third gets " (3)". The counter resets only when
            ' no such window is open, so numbers keep rising while any window remains.
            highestFormNumber += 1
            With result
                .Text &= " (" & highestFormNumber.ToString & ")"
            End With
        Else
            highestFormNumber = 1
        End If

        result.MdiParent = mainForm
        result.Show()

        ' The query is assigned after Show, so the first execution runs in a visible, attached
        ' window.
        result.Query = query
    End Sub

    ''' <summary>
    ''' Shared by all instances, so numbering spans every open query window.
    ''' </summary>
    Private Shared highestFormNumber As Integer

    Private Sub AdHocAnalysisQueryExecutionForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If Me.CReload.Enabled Then
            ' Closing is allowed only when no reload is running, and any formatting still in
            ' progress in the control is cancelled.
            Me.CAdHocAnalysisQueryExecutionControl.CancelFormatting()
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub AdHocAnalysisQueryExecutionForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        With Me.ShortcutGenerator
            ' Grafiken anpassen.
            Dim imageHeight As Integer = 2 * Me.CReload.Height \ 3
            Me.CReload.Image = GraphicsHelper.GetScaledImage(My.Resources.CommandRefresh, imageHeight)
            Me.CCopy.Image = GraphicsHelper.GetScaledImage(My.Resources.CommandCopy, imageHeight)
            Me.CLiveLink.Image = GraphicsHelper.GetScaledImage(My.Resources.CommandLiveLink, imageHeight)

            ' Buttons hinzufügen.
            .Add(Me.CReload)
            .Add(Me.CCopy)
            .Add(Me.CLiveLink)
        End With

        ' Called after all three buttons have been added, so shortcuts are found for each of them.
        Me.ShortcutGenerator.StartFindingShortcuts()
    End Sub

    Private Sub CAdHocAnalysisQueryExecutionControl_QueryFinished(sender As Object, e As EventArgs) Handles CAdHocAnalysisQueryExecutionControl.QueryFinished
        ' Re-evaluates Copy each time the control signals a finished query, not only at the end of
        ' Reload.
        Me.CCopy.Enabled = Me.CAdHocAnalysisQueryExecutionControl.CanCopy
    End Sub

    Private Sub CLiveLink_Click(sender As Object, e As EventArgs) Handles CLiveLink.Click
        WizardDialog.InvokeWizard(Me, New AdHocAnalysisLiveLinkWizard(Me.Query))
    End Sub

    ''' <summary>
    ''' Has no effect for this form.
    ''' </summary>
    Public Sub ReloadReferenceData() Implements IDataDocument.ReloadReferenceData
    End Sub

End Class
