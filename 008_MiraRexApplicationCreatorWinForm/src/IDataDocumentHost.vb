''' <summary>
''' A single method, RequeryAvailableCommands, through which a data document host refreshes the
''' commands it offers.
''' </summary>
Public Interface IDataDocumentHost
    Sub RequeryAvailableCommands()
End Interface
