' Enumeration field with exactly three fixed entries, Insert, Update and Delete, each with a
' German display text.
Imports System

Namespace FieldTypes
Public Class RowChangeTypeField
  Inherits EnumerationField


  Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
    MyBase.New(name, isNullable)

    With Me.Entries
      .Add("Insert", "Hinzufügen")
      .Add("Update", "Ändern")
      .Add("Delete", "Löschen")
    End With
  End Sub

End Class
End Namespace
