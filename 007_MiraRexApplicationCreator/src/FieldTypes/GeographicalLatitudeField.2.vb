' Latitude field that allows -90 to 90 degrees, or 47 to 56 degrees when limitToGermany is set.
' The limits are passed to the coordinate base as its minimum and maximum.
Imports System

Namespace FieldTypes

  Public Class GeographicalLatitudeField
    Inherits GeographicalCoordinateFieldBase

    Public Sub New(ByVal name As String,
                   ByVal isNullable As Boolean)
      MyBase.New(name, isNullable, -90, 90)
    End Sub

    Public Sub New(ByVal name As String,
                   ByVal isNullable As Boolean,
                   ByVal limitToGermany As Boolean)
      MyBase.New(name,
                 isNullable,
                 Utilities.LogicFunctions.IIf(Of Double)(limitToGermany, 47, -90),
                 Utilities.LogicFunctions.IIf(Of Double)(limitToGermany, 56, 90))
    End Sub

  End Class

End Namespace
