''' <summary>
''' Reports a preferred height and width, each taking a realize flag whose effect is left to the
''' implementer.
''' </summary>
Public Interface IPreferredSize
    ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer
    ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer
End Interface
