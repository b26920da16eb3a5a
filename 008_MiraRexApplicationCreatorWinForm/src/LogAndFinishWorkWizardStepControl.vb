' Hosts a wizard step that works in the background and mirrors its events onto the control's
' logger, status text and progress bar. Assigning WizardStep stores the step in a WithEvents
' field, so the Handles clauses below attach to whichever step is currently assigned. Action
' start, finish and message events are passed on to CtlLogger. Status and progress events show and
' update their controls, and AllActionsFinished hides those controls again. The Waiting event
' pumps the message loop so the form keeps responding while the step runs.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.StandardForms

''' <summary>
''' Represents those wizard steps which do their work in the background. So for external
''' classes (those using this control) it is enough to drop a control based on this into
''' a wizard form. Potential data collected through previous controls is being passed to
''' the control over the WizardStep.
''' </summary>
Public Class LogAndFinishWorkWizardStepControl
    Inherits WizardStepControlWithShortcutGeneratorBase

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private WithEvents myWizardStep As LogWorkWizardStepBase
    Public Overrides Property WizardStep() As WizardStepBase
        Get
            Return myWizardStep
        End Get
        Set(ByVal value As WizardStepBase)
            ' CType throws an InvalidCastException for any step that is not a
            ' LogWorkWizardStepBase. Nothing passes through and skips the label and scaling setup.
            myWizardStep = CType(value, LogWorkWizardStepBase)
            If myWizardStep IsNot Nothing Then
                ' An empty description hides the label instead of leaving a blank area.
                If myWizardStep.Description.Length > 0 Then
                    CtlDescription.Text = myWizardStep.Description
                    CtlDescription.Visible = True
                Else
                    CtlDescription.Visible = False
                End If
                ' Scaling runs on each assignment of a non-null step, after the description
                ' label's text and visibility have been set.
                VisualStyleForm.ScaleControlToScaleFactor(Me)
            End If
        End Set
    End Property

    Private Sub CtlCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlCopy.Click
        CtlLogger.CopyLogToClipboard()
    End Sub

    Private Sub myWizardStep_ActionStarted(ByVal sender As Object, ByVal e As LogWorkWizardStepBase.MessageEventArgs) Handles myWizardStep.ActionStarted
        CtlLogger.ActionStarted(e.Message)
    End Sub
    Private Sub myWizardStep_ActionFinished(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myWizardStep.ActionFinished
        CtlLogger.ActionFinished()
    End Sub
    Private Sub myWizardStep_Message(ByVal sender As Object, ByVal e As LogWorkWizardStepBase.MessageEventArgs) Handles myWizardStep.Message
        CtlLogger.LogMessage(e.Message)
    End Sub
    Private Sub myWizardStep_AllActionsFinished(ByVal sender As Object, ByVal e As System.EventArgs) Handles myWizardStep.AllActionsFinished
        CtlLogger.AllActionsFinished()
        CtlStatusText.Visible = False
        CtlProgressBar.Visible = False
    End Sub

    ''' <summary>
    ''' Blocks re-entry. DoEvents can dispatch another Waiting event while an earlier DoEvents is
    ''' still running, and this flag makes that nested call return at once. The Finally block clears
    ''' the flag even if message processing throws.
    ''' </summary>
    Private myIsWaiting As Boolean
    Private Sub myWizardStep_Waiting(ByVal sender As Object, ByVal e As System.EventArgs) Handles myWizardStep.Waiting
        If Not myIsWaiting Then
            Try
                myIsWaiting = True
                Application.DoEvents()
            Finally
                myIsWaiting = False
            End Try
        End If
    End Sub

    Private Sub myWizardStep_Progress(ByVal sender As Object, ByVal e As LogWorkWizardStepBase.ProgressEventArgs) Handles myWizardStep.Progress
        CtlProgressBar.Visible = True
        ' ProgressBar.Value throws ArgumentOutOfRangeException when PercentComplete lies outside
        ' the bar's Minimum..Maximum range.
        CtlProgressBar.Value = e.PercentComplete
    End Sub
    Private Sub myWizardStep_StatusMessage(ByVal sender As Object, ByVal e As LogWorkWizardStepBase.MessageEventArgs) Handles myWizardStep.StatusMessage
        CtlStatusText.Visible = True
        CtlStatusText.Text = e.Message
    End Sub
    Private Sub myWizardStep_GetLog(ByVal sender As Object, ByVal e As LogWorkWizardStepBase.GetLogEventArgs) Handles myWizardStep.GetLog
        CtlLogger.RetrieveLog(e.LogText)
    End Sub

    ''' <summary>
    ''' Nothing remains to set up here, because all wiring happens when WizardStep is assigned.
    ''' </summary>
    Public Overrides Sub CompleteInitialization()
    End Sub
End Class
