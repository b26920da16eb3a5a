' Table editor layout: labels above their controls, or labels and controls side by side.
Namespace Hints
Public Enum TableEditorLayoutType
    LabelsAboveControls = 0
    SideBySide = 1
End Enum
End Namespace
