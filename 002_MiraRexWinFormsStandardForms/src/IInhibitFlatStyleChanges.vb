''' <summary>
''' Dieses Interface kennzeichnet Klassen (in der Regel Forms), denen es verboten
''' ist, FlatStyle-Aenderungen an Ihren Controls vorzunehmen.
''' </summary>
Public Interface IInhibitFlatStyleChanges
    ''' <summary>
    ''' Read-only, so only the implementing class decides this value.
    ''' </summary>
    ReadOnly Property InhibitFlatStyleChanges() As Boolean
End Interface
