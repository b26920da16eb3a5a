''' <summary>
''' A document with a fixed command set; raise AvailableCommandsChanged whenever a CommandAvailable
''' result may have changed.
''' </summary>
Public Interface IDataDocument

    ''' <summary>
    ''' Tritt ein, wenn sich die verfügbaren Befehle geändert haben.
    ''' </summary>
    Event AvailableCommandsChanged As EventHandler

    ''' <summary>
    ''' Gibt an, ob der angegebene Befehl verfügbar ist.
    ''' </summary>
    Default ReadOnly Property CommandAvailable(ByVal command As DataDocumentCommand) As Boolean

    ''' <summary>
    ''' Führt den angegebenen Befehl aus.
    ''' </summary>
    Function PerformCommand(ByVal command As DataDocumentCommand, ByVal askUserFirst As Boolean) As Boolean

    Sub ReloadReferenceData()

    ''' <summary>
    ''' Members carry explicit values 0 to 9; keep existing numbers unchanged when adding a command.
    ''' </summary>
    Enum DataDocumentCommand
        Reload = 0
        Save = 1
        Cut = 2
        Copy = 3
        Paste = 4
        Delete = 5
        AddNew = 6
        Undo = 7
        Duplicate = 8
        Merge = 9
    End Enum
End Interface
