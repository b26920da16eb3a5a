' Longitude field that allows -180 to 180 degrees, or 5 to 15 degrees when limitToGermany is set.
' The limits are passed to the coordinate base as its minimum and maximum.
Namespace FieldTypes

  Public Class GeographicalLongitudeField
    Inherits GeographicalCoordinateFieldBase

    Public Sub New(ByVal name As String,
                   ByVal isNullable As Boolean)
      MyBase.New(name, isNullable, -180, 180)
    End Sub

    Public Sub New(ByVal name As String,
                   ByVal isNullable As Boolean,
                   ByVal limitToGermany As Boolean)
      MyBase.New(name,
                 isNullable,
                 Utilities.LogicFunctions.IIf(Of Double)(limitToGermany, 5, -180),
                 Utilities.LogicFunctions.IIf(Of Double)(limitToGermany, 15, 180))
    End Sub

  End Class

End Namespace
