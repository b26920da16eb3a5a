''' <summary>
''' A control tied to a master table that can reload its reference data when asked.
''' </summary>
Public Interface IReferenceControl
    Sub ReloadReferenceData()
    ReadOnly Property MasterTable() As Table
End Interface
