''' <summary>
''' Exposes DefaultFocus so that callers can ask an implementer to set its default focus.
''' </summary>
Public Interface IDefaultFocus
    Sub DefaultFocus()
End Interface
