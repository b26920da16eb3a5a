' Base for system identifiers: text of 1–128 characters shown to users as "Feld" unless a subclass
' renames it.
Namespace FieldTypes

  Public Class SystemNameField
    Inherits StringField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable, 1, 128)

      MyBase.FriendlyName = "Feld"
    End Sub

  End Class

End Namespace
