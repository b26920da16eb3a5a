''' <summary>
''' Chooses whether results are shown as Ist or Soll; Ist is the default.
''' </summary>
Public Enum ErgebnisAnzeige
    Ist
    Soll
End Enum
