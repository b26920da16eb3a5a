''' <summary>
''' Names three ways of filtering Ansatz entries, one of which applies no filter.
''' </summary>
Public Enum AnsatzEntryFiltering
    ByFieldHaushaltsstelleAusblenden
    ByAnsatzAndErgebnis
    NichtFiltern
End Enum
