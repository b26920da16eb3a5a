' Carries the graph wizard step a command runs against; the constructor rejects Nothing, so
' WizardStep is always set.
Namespace Wizards
    Public Class GraphWizardStepCommandExecutionArgs
        Sub New(ByVal wizardStep As GraphWizardStepBase)
            If wizardStep Is Nothing Then
                Throw New ArgumentNullException("wizardStep")
            End If

            Me.WizardStep = wizardStep
        End Sub

        Public ReadOnly Property WizardStep() As GraphWizardStepBase

    End Class
End Namespace
