''' <summary>
''' Implemented by objects that are sorted by a preferred order (see PreferredOrderComparer).
''' </summary>
Public Interface IPreferredOrder
    Property PreferredOrder() As Integer
End Interface
