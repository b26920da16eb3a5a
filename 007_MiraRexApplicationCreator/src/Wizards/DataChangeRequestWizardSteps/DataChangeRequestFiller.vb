Imports MiraRex.ApplicationCreator.DataChangeRequests

Namespace Wizards.DataChangeRequestWizardSteps

  ''' <summary>
  ''' Creates a <see cref="WizardStepBase"/>.
  ''' </summary>
  Public Delegate Function StepCreator() As WizardStepBase

  ''' <summary>
  ''' Fills the <see cref="MiraRex.ApplicationCreator.DataChangeRequests.DataChangeRequestInfo">Change Request Information</see>.
  ''' </summary>
  Public Interface IDataChangeRequestFiller

    ''' <summary>
    ''' Fills the <see cref="MiraRex.ApplicationCreator.DataChangeRequests.DataChangeRequestInfo">Change Request Information</see>.
    ''' </summary>
    ''' <param name="request">Change Request Information</param>
    Sub FillRequest(ByVal request As MiraRex.ApplicationCreator.DataChangeRequests.DataChangeRequestInfo)

  End Interface

End Namespace
