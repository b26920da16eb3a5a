Namespace Wizards

  ''' <summary>
  ''' Completes a runtime condition of an ad hoc analysis.
  ''' </summary>
  Public Interface IAdHocAnalysisRuntimeConditionCompleter
    ''' <summary>
    ''' Completes condition in place. The Sub returns nothing, so every result must be written into
    ''' condition itself.
    ''' </summary>
    Sub CompleteCondition(ByVal condition As AdHocAnalysis.ConditionBase)
  End Interface

  ''' <summary>
  ''' Defines a function that creates a <see cref="WizardStepBase"/>.
  ''' </summary>
  Public Delegate Function WizardStepCreator() As WizardStepBase

End Namespace
