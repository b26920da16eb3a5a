' Selects the amount field and currency marker the generator writes.
Option Strict On
Option Explicit On

Namespace Dtaus
Public Enum DtausCurrency
    DM
    Euro
End Enum
End Namespace
