' Hosts a wizard object in a dialog window and keeps the window in step with the wizard's events:
' button states, the default button, window and step titles, message boxes and closing. Each
' step's control is created on first entry and kept in CStepControlPanel, so a control's position
' in that panel's Controls collection equals its step index. Going back one step removes and
' disposes the last control. The wizard is started from the first Application.Idle event after
' construction rather than from the constructor. InvokeWizard is the entry point and shows the
' dialog either modally or as an MDI child.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.StandardForms
Imports System.Globalization
Imports System.Windows.Forms

Public Class WizardDialog
    Inherits PersistentAppearanceForm
    ''' <summary>
    ''' Declared WithEvents so that every handler below marked with Handles myWizard is attached as
    ''' soon as the constructor assigns this field.
    ''' </summary>
    Dim WithEvents myWizard As WizardBase
    ''' <summary>
    ''' Set once the wizard has been invoked, so a second Idle event cannot start it twice.
    ''' </summary>
    Private myWasInvoked As Boolean
    Private myFixedPersistentAppearanceKey As String = String.Empty

    Private Function CreateStepControl() As Control
        Return ApplicationCompleter.DefaultApplicationCompleter.WizardStepControlFactories.CreateControl(Me.myWizard.CurrentStep)
    End Function

    Private Function GetCurrentStepControl() As Control
        Return Me.CStepControlPanel.Controls(Me.myWizard.CurrentStepIndex)
    End Function

    Private Sub RemoveAcceptButton()
        ' VB binds AndAlso tighter than OrElse, so the default button is cleared only when it
        ' points at a button whose action has just become unavailable.
        If Me.AcceptButton Is Me.CForward AndAlso Not Me.myWizard.CanGoForward OrElse _
                Me.AcceptButton Is Me.CFinish AndAlso Not Me.myWizard.CanFinish Then
            Me.AcceptButton = Nothing
        End If
    End Sub

    Private Sub SetAcceptButton()
        ' Finish takes priority over Forward; if neither is possible, the default button left by
        ' RemoveAcceptButton stays in place.
        If Me.myWizard.CanFinish Then
            Me.AcceptButton = Me.CFinish
        ElseIf Me.myWizard.CanGoForward Then
            Me.AcceptButton = Me.CForward
        End If
    End Sub

    Private Sub UpdateWindowTitle()
        Dim strNewText As String = Me.myWizard.CurrentStepTitle
        If strNewText <> Me.Text Then
            Me.Text = strNewText
        End If
    End Sub

    ''' <summary>
    ''' Zeigt das Steuerelement für den aktuellen Schritt an.
    ''' </summary>
    ''' <remarks>Bei Bedarf wird das Steuerelement mithilfe der in <see
    ''' cref="ApplicationCompleter.DefaultApplicationCompleter.WizardStepControlFactories"/> hinterlegten Fabrikmethode erzeugt und
    ''' im Panel <see cref="CStepControlPanel"/> eingefügt. Alle anderen Steuerelemente werden verborgen.</remarks>
    Private Sub myWizard_CurrentStepEntered(ByVal sender As Object, ByVal e As EventArgs) _
            Handles myWizard.CurrentStepEntered
        ' All step controls are hidden first, so that only the current step's control is shown at
        ' the end.
        Dim objCurrentStepIndex As Int32
        For Each objStepControl As Control In Me.CStepControlPanel.Controls
            objStepControl.Visible = False
        Next

        ' An index at or past the end means a step is being entered for the first time; the new
        ' control is appended, so its position becomes the step index as long as steps are entered
        ' one at a time.
        If Me.myWizard.CurrentStepIndex >= Me.CStepControlPanel.Controls.Count Then
            Dim objCurrentControl As Control = Me.CreateStepControl()
            Dim objWizardStepControl As IWizardStepControl = DirectCast(objCurrentControl, IWizardStepControl)

            ' The step is assigned and the control docked before CompleteInitialization is called,
            ' so initialization sees its step and final layout.
            objWizardStepControl.WizardStep = Me.myWizard.CurrentStep
            Me.CStepControlPanel.Controls.Add(objCurrentControl)
            objCurrentControl.Dock = DockStyle.Fill
            objWizardStepControl.CompleteInitialization()
        ElseIf Me.myWizard.CurrentStepIndex < Me.CStepControlPanel.Controls.Count - 1 Then
            objCurrentStepIndex = Me.CStepControlPanel.Controls.Count - 1
            Dim objControl As Control = Me.CStepControlPanel.Controls(objCurrentStepIndex)
            Me.CStepControlPanel.Controls.RemoveAt(objCurrentStepIndex)
            objControl.Dispose()
        End If
        Me.CTitle.Text = Me.myWizard.CurrentStep.FriendlyName
        ' The step number shown is 1-based and formatted without decimals in the current culture.
        Me.CStepNumber.Text = String.Format(System.Globalization.CultureInfo.CurrentCulture, "Schritt {0:N0}", Me.myWizard.CurrentStepIndex + 1)
        With Me.GetCurrentStepControl()
            .Visible = True
            .Focus()
        End With
        Me.UpdateWindowTitle()
    End Sub

    Private Sub myWizard_CanAbortChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles myWizard.CanAbortChanged
        Me.CAbort.Enabled = Me.myWizard.CanAbort
    End Sub

    Private Sub myWizard_CanGoBackChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles myWizard.CanGoBackChanged
        Me.CBack.Enabled = Me.myWizard.CanGoBack
    End Sub

    Private Sub myWizard_CanGoForwardChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles myWizard.CanGoForwardChanged
        ' The default button is cleared before the button is enabled or disabled and set again
        ' afterwards, so Enter never triggers a disabled action.
        Me.RemoveAcceptButton()
        Me.CForward.Enabled = Me.myWizard.CanGoForward
        Me.SetAcceptButton()
    End Sub

    Private Sub myWizard_CanFinishChanged(ByVal sender As Object, ByVal e As EventArgs) _
            Handles myWizard.CanFinishChanged
        Me.RemoveAcceptButton()
        Me.CFinish.Enabled = Me.myWizard.CanFinish
        Me.SetAcceptButton()
    End Sub

    Private Sub ApplicationIdleHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' The handler removes itself, so the wizard is invoked only when the message loop first
        ' goes idle, after the constructor has returned.
        If Not Me.myWasInvoked Then
            Me.myWasInvoked = True
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Me.ApplicationIdleHandler
            Me.myWizard.Invoke()
        End If
    End Sub

    Private Sub CBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CBack.Click
        Me.myWizard.GoBack()
    End Sub
    Private Sub CForward_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CForward.Click
        ' The Finally block restores the cursor even if the wizard step throws.
        Me.Cursor = Cursors.WaitCursor
        Try
            Me.myWizard.GoForward()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub CFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CFinish.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.myWizard.Finish()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub CAbort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CAbort.Click
        Me.myWizard.Abort()
    End Sub

    Private Sub myWizard_ErrorMessage(ByVal sender As Object, ByVal e As ErrorMessageEventArgs) Handles myWizard.ErrorMessage
        ' After the message box closes, focus returns to the current step's control so the user
        ' can correct the input.
        MessageBox.Show(Me, e.Message, Me.myWizard.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Me.GetCurrentStepControl.Focus()
    End Sub

    Private Sub myWizard_WarningMessage(ByVal sender As Object, ByVal e As WarningMessageEventArgs) Handles myWizard.WarningMessage
        ' The warning counts as accepted only when OK is pressed; Cancel or closing the box leaves
        ' IsAccepted false.
        e.IsAccepted = (MessageBox.Show(Me, e.Message, Me.myWizard.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK)
        Me.GetCurrentStepControl.Focus()
    End Sub

    Private Sub myWizard_YesNoCancelMessage(ByVal sender As Object, ByVal e As YesNoCancelMessageEventArgs) Handles myWizard.YesNoCancelMessage
        ' Yes is the default button; each of the three results is mapped to the matching wizard
        ' answer.
        Select Case MessageBox.Show(Me, e.Message, Me.myWizard.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            Case DialogResult.Yes
                e.Answer = YesNoCancelValue.Yes
            Case DialogResult.No
                e.Answer = YesNoCancelValue.No
            Case DialogResult.Cancel
                e.Answer = YesNoCancelValue.Cancel
        End Select
        Me.GetCurrentStepControl.Focus()
    End Sub

    Private Sub WizardDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is allowed once the wizard has finished; otherwise the wizard is asked whether
        ' it may be aborted, and closing is cancelled if it refuses.
        e.Cancel = Not Me.myWizard.IsFinished AndAlso Not Me.myWizard.RequestAbort()
    End Sub
    Private Sub WizardDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' If the form closes while the wizard has neither finished nor been aborted, the wizard is
        ' aborted here.
        If Not Me.myWizard.IsFinished AndAlso Not Me.myWizard.IsAborted Then
            Me.myWizard.Abort()
        End If
    End Sub

    Private Sub myWizard_WizardAborted(ByVal sender As Object, ByVal e As EventArgs) Handles myWizard.WizardAborted
        ' The wizard's own abort or finish closes the window, which then passes through the
        ' FormClosing check above.
        Me.Close()
    End Sub

    Private Sub myWizard_WizardFinished(ByVal sender As Object, ByVal e As EventArgs) Handles myWizard.WizardFinished
        Me.Close()
    End Sub

    Public Sub New(ByVal wizard As WizardBase)
        MyBase.New()

        Me.InitializeComponent()
        ' InitializeComponent runs before the argument check, so the designer controls exist even
        ' when construction fails.
        If wizard Is Nothing Then
            Throw New ArgumentNullException("wizard")
        End If
        Me.myWizard = wizard
        Me.Text = Me.myWizard.Title
        ' A layout hint, if present, sets the initial window size before the sizes are scaled for
        ' the user's settings.
        Dim objWizardLayoutHint As WizardLayoutHint = wizard.Hints.FindFirst(Of WizardLayoutHint)()

        If Not objWizardLayoutHint Is Nothing Then
            Me.Width = objWizardLayoutHint.WindowWidth
            Me.Height = objWizardLayoutHint.WindowHeight
        End If
        VisualStyleForm.ScaleControlToScaleFactor(Me.CTitlePanel)
        VisualStyleForm.ScaleControlToScaleFactor(Me.CtlTableLayoutPanelBottom)
        VisualStyleForm.ScaleSizeForUser(Me)
        Me.CStepControlPanel.Padding = New Padding(VisualStyleForm.ScaleForUser(Me.CStepControlPanel.Padding.All))
        ' The handler is attached last, so the wizard cannot start before the dialog is fully set
        ' up.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf Me.ApplicationIdleHandler
    End Sub

    Public ReadOnly Property Wizard() As WizardBase
        Get
            Return Me.myWizard
        End Get
    End Property

    Public Shared Function InvokeWizard(ByVal owner As IWin32Window, ByVal wizard As WizardBase) As Boolean
        If wizard Is Nothing Then
            Throw New ArgumentNullException("wizard")
        End If
        ' The wizard is checked before any window is created.
        wizard.Check()
        Dim objWizardLayout As WizardLayoutHint = wizard.Hints.FindFirst(Of WizardLayoutHint)()

        ' The dialog is modal unless a layout hint explicitly sets RunModal to false.
        If objWizardLayout Is Nothing OrElse objWizardLayout.RunModal Then
            Using objWizardDialog As New WizardDialog(wizard)
                objWizardDialog.ShowDialog(owner)
                ' For a modal dialog the result is whether the wizard finished; the Using block
                ' disposes the dialog once ShowDialog returns.
                Return wizard.IsFinished
            End Using
        Else
            Dim objWizardDialog As New WizardDialog(wizard)
            ' The non-modal dialog becomes an MDI child of the main form, hides its
            ' appearance-persistence button and returns True at once, without waiting for the
            ' wizard to finish.
            objWizardDialog.CtlPersistAppearanceButton.Visible = False
            objWizardDialog.MdiParent = ApplicationCompleter.DefaultApplicationCompleter.MainForm
            objWizardDialog.Show()
            Return True
        End If
    End Function

    Private Sub myWizard_CurrentStepTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles myWizard.CurrentStepTitleChanged
        Me.UpdateWindowTitle()
    End Sub
    Public Overrides Function ToString() As String
        ' The null-conditional operator leaves only the type name and label when no wizard is set.
        Return MyBase.GetType.FullName & ", Text: " & Me.myWizard?.Title
    End Function
End Class
