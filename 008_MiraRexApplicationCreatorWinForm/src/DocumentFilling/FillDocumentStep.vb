' Final background step of the wizard, which fills the chosen template with the collected
' placeholders. It reads both earlier steps from the parent wizard, hands the template path and
' placeholders to the selected filler inside FillDocumentArgs, and logs the filler's diagnostics
' and remarks. WizardShouldClose starts as True and is cleared when the filler throws or
' diagnostics were requested, so the log stays visible. PostProcessResult then finishes the wizard
' only when it may close itself.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities.Logging
Imports MiraRex.Utilities.Collections
Imports System.Diagnostics.CodeAnalysis

Namespace DocumentFilling
   Public Class FillDocumentStep
      Inherits LogWorkWizardStepBase

      Friend Sub New()
         MyBase.New("FillDocument", False)
      End Sub

      <SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId:="MiraRex.ApplicationCreator.Wizards.LogWorkWizardStepBase.set_FriendlyName(System.String)")>
      <SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId:="MiraRex.ApplicationCreator.Wizards.LogWorkWizardStepBase.set_Description(System.String)")>
      Public Overrides Sub InitializeStep()
         MyBase.InitializeStep()

         FriendlyName = "Dokument wird ausgefüllt"
         Description = "Bitte warten Sie, bis alle Platzhalter im Dokument ausgefüllt wurden."
      End Sub

      Protected Overrides Function DoWorkInBackgroundThread() As LogWorkWizardStepResult
         Try
            ' Set first so that a normal run closes the wizard, and the paths below clear it when
            ' the user should see the log.
            myWizardShouldClose = True
            Dim collectDataStep As CollectDataStep = Parent.GetFirstStep(Of CollectDataStep)()
            Dim chooseTemplateStep As ChooseTemplateStep = Parent.GetFirstStep(Of ChooseTemplateStep)()

            LogActionStartedFromBackgroundThread("Fülle Platzhalter")
            Dim documentFillingResult As Boolean = False
            Dim args As New FillDocumentArgs(chooseTemplateStep.Template, collectDataStep.Placeholders)
            ' Filler exceptions are logged and shown but not returned as a failed step result.
            ' documentFillingResult then stays False, and the failure message below is added.
            Try
               documentFillingResult = chooseTemplateStep.DocumentFiller.FillDocument(args)
               Dim isDocumentOpen As Boolean = args.DocumentWasOpenedInTargetApplication
            Catch ex As Exception
               Log(ex)
               LogMessageFromBackgroundThread(ex.Message)
               myWizardShouldClose = False
            Finally
               ' Beeps whether the filling succeeded or threw.
               Beep()
            End Try


            ' Requested diagnostics keep the wizard open so the protocol can be read.
            If chooseTemplateStep.ProvideDiagnostics Then
               LogDiagnosticMessages("Diagnose-Protokoll", args.DiagnosticMessages)
               myWizardShouldClose = False
            End If

            If args.RemarksFromFiller.Count > 0 Then
               ' Identical remarks are grouped, so a remark reported three times is logged once as
               ' "remark (3)", and a single remark appears without a count.
               For Each group In args.RemarksFromFiller.GroupBy(Function(Remark) Remark, Function(Remark, remarks) New With {.Remark = Remark, .Count = remarks.Count})
                  If group.Count = 1 Then
                     LogMessageFromBackgroundThread(group.Remark)
                  Else
                     LogMessageFromBackgroundThread("{0} ({1:N0})", group.Remark, group.Count)
                  End If

               Next

            End If
            If Not documentFillingResult Then
               LogMessageFromBackgroundThread("Das Ausfüllen ist fehlgeschlagen.")
            End If

            LogActionFinishedFromBackgroundThread()
         Catch ex As Exception
            Return New LogWorkWizardStepResult(ex)
         End Try

         Return New LogWorkWizardStepResult(True)
      End Function

      ''' <summary>
      ''' Replays the filler's nested diagnostics into the log under one header action. An empty
      ''' collection logs nothing, not even the header.
      ''' </summary>
      Private Sub LogDiagnosticMessages(ByVal header As String, ByVal messages As DiagnosticMessageCollection)
         If messages.Count > 0 Then
            LogActionStartedFromBackgroundThread(header)

            For Each message As DiagnosticMessage In messages
               Select Case message.Action
                  Case DiagnosticMessageAction.Start
                     LogActionStartedFromBackgroundThread(message.Text)
                  Case DiagnosticMessageAction.Message
                     LogMessageFromBackgroundThread(message.Text)
                  ' A finish message closes the innermost open action first, then logs its text if
                  ' the text is not empty.
                  Case DiagnosticMessageAction.Finish
                     LogActionFinishedFromBackgroundThread()
                     If message.Text.Length > 0 Then LogMessageFromBackgroundThread(message.Text)
               End Select
            Next

            LogActionFinishedFromBackgroundThread()
         End If
      End Sub

      Public ReadOnly Property WizardShouldClose As Boolean
         Get
            Return myWizardShouldClose
         End Get
      End Property
      Private myWizardShouldClose As Boolean

      <SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
      Protected Overrides Sub PostProcessResult()
         MyBase.PostProcessResult()
         ' The wizard closes itself only when finishing is allowed and nothing asked to keep the
         ' log on screen.
         If CanFinish AndAlso WizardShouldClose Then
            Parent.Finish()
         End If
      End Sub

   End Class
End Namespace
