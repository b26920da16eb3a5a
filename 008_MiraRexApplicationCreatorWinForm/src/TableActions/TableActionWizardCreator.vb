' A delegate that creates a WizardBase from the TableActionArgs of a table action.
Imports MiraRex.ApplicationCreator.Wizards

Namespace TableActions
Public Delegate Function TableActionWizardCreator(ByVal args As TableActionArgs) As WizardBase
End Namespace
