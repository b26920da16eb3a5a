''' <summary>
''' Six policies for entering Ansätze; AnsatzerfassungData.AnsatzPolicy holds one, defaulting to
''' Unrestricted, the zero value.
''' </summary>
Public Enum AnsatzEntryPolicy
    Unrestricted
    OnlyWithoutKlr
    OnlyWithKlrIfApplicable
    AllWithKlrIgnored
    ReadOnlyShowKlr
    ReadOnlyIgnoreKlr
End Enum
