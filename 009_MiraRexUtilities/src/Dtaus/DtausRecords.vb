' Bit flags that the generator ORs into its mask of allowed records.
Option Strict On
Option Explicit On

Namespace Dtaus
<Flags()> _
Public Enum DtausRecords
    None = 0
    AHeader = 1
    CTransfer = 2
    EFooter = 4
End Enum
End Namespace
