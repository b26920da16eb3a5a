' Moves the wizard through an array of table payloads, one step per payload. Each step holds its
' own manager fixed to one index. CreateNextStep builds the next payload's step with a new manager
' at index + 1. After the last payload it invokes the follower creator instead.
Namespace Wizards.DataChangeRequestWizardSteps

    Public Class StepManager

        Private myWizard As WizardBase
        Private myPayloads As TablePayloadBase()
        Private myPayloadIndex As Integer
        Private myFollowerStepCreator As StepCreator

        Private Sub NewInternal(ByVal wizard As WizardBase, ByVal payloads As TablePayloadBase(), ByVal payloadIndex As Integer, ByVal followerStepCreator As StepCreator)
            If wizard Is Nothing Then Throw New ArgumentNullException("wizard")
            If payloads Is Nothing Then Throw New ArgumentNullException("payloads")
            ' Also rejects an empty array: with Length 0 the upper bound is -1, and index 0 is out
            ' of range.
            If payloadIndex < 0 OrElse payloadIndex > payloads.Length - 1 Then Throw New ArgumentOutOfRangeException("payloads")
            If followerStepCreator Is Nothing Then Throw New ArgumentNullException("followerStepCreator")
            myWizard = wizard
            myPayloads = payloads
            myPayloadIndex = payloadIndex
            myFollowerStepCreator = followerStepCreator
        End Sub

#Region "Constructor"

        Public Sub New(ByVal wizard As WizardBase, ByVal payloads As TablePayloadBase(), ByVal followerStepCreator As StepCreator)
            NewInternal(wizard, payloads, 0, followerStepCreator)
        End Sub

        Private Sub New(ByVal wizard As WizardBase, ByVal payloads As TablePayloadBase(), ByVal payloadIndex As Integer, ByVal followerStepCreator As StepCreator)
            NewInternal(wizard, payloads, payloadIndex, followerStepCreator)
        End Sub

#End Region

        Public Function CreateNextStep() As WizardStepBase
            If myPayloadIndex < myPayloads.Length - 1 Then
                ' Example with three payloads: index 0 builds the step for payload 1 with a
                ' manager at index 1. Index 2 invokes the follower.
                Return myPayloads(myPayloadIndex + 1).CreateWizardStep(New StepManager(myWizard, myPayloads, myPayloadIndex + 1, myFollowerStepCreator))
            Else
                Return myFollowerStepCreator.Invoke()
            End If
        End Function

        Public Function GetUniqueStepName() As String
            ' Returns "Step" followed by the 32 hex digits of a new Guid, so each call gives a
            ' different name.
            Return "Step" & Guid.NewGuid().ToString().Replace("-", String.Empty)
        End Function

    End Class

End Namespace
