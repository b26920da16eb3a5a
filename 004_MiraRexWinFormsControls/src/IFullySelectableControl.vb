''' <summary>
''' Contract for a control that can select all of its content on request.
''' </summary>
Public Interface IFullySelectableControl
    Sub SelectFullContent()
End Interface
