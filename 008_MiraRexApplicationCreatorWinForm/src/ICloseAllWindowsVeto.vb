''' <summary>
''' Lets a window decide whether a close-all-windows request closes it.
''' </summary>
Public Interface ICloseAllWindowsVeto
    ''' <summary>
    ''' Gibt an, ob das Fenster beim Schließen aller Fenster geschlossen werden soll.
    ''' </summary>
    ReadOnly Property ShouldCloseOnCloseAllWindows() As Boolean
End Interface
