' Carries the last selected command arguments that a GetData handler hands back.
Imports MiraRex.ApplicationCreator.DataOverview

Namespace Wizards
Public Class DataOverviewWizardStepGetDataEventArgs
    Inherits EventArgs

    Public Property LastSelectedCommandArgs As DataOverviewCommandArgs

End Class
End Namespace
