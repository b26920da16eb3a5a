''' <summary>
''' Base for factories that create the control for a given wizard step.
''' </summary>
Public MustInherit Class WizardStepControlFactoryBase

    Public MustOverride Function CreateControl(ByVal wizardStep As Wizards.WizardStepBase) As Control

End Class
