''' <summary>
''' Contract for a control that exposes its current content as a read-only description string.
''' </summary>
Public Interface ICurrentContentDescriber
    ReadOnly Property CurrentContentDescription() As String
End Interface
