Imports MiraRex.ApplicationCreator.Wizards

''' <summary>
''' WizardStep is Nothing while unbound. The hosting wizard calls CompleteInitialization after it is
''' initialized, so work that needs wizard state goes there.
''' </summary>
Public Interface IWizardStepControl

    ''' <summary>
    ''' Gibt den <see cref="WizardStepBase">WizardStep</see> an, an welchen die aktuelle Control gebunden ist
    ''' bzw. setzt diesen.
    ''' </summary>
    ''' <value>Der <see cref="WizardStepBase">WizardStep</see> an den die Control gebunden ist.
    ''' Ist die Control an keinen Step gebunden, muss der Wert Nothing sein.</value>
    Property WizardStep() As WizardStepBase

    ''' <summary>
    ''' Wird nach der Initialisierung des Wizards vom Hosting-Wizard aufgerufen,
    ''' um Aktionen in der WizardControl auszuführen, die erst nach einem bestimmten
    ''' Zustand des Wizard durchgeführt werden können.
    ''' </summary>
    Sub CompleteInitialization()
End Interface
