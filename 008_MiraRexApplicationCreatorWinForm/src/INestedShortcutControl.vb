' Lets a nested control register itself with a ShortcutGenerator so that it takes part in shortcut
' generation.
Imports MiraRex.WinForms.StandardForms

Public Interface INestedShortcutControl
    Sub RegisterForShortcutGeneration(ByVal sc As ShortcutGenerator)
End Interface
