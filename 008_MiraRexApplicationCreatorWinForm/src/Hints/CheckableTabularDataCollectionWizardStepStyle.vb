' Chooses whether a checkable tabular wizard step uses check boxes or selects whole rows.
Namespace Hints
Public Enum CheckableTabularDataCollectionWizardStepStyle
    CheckBoxes = 0
    SelectedWholeRows = 1
End Enum
End Namespace
