' SystemNameField variant (1–128 characters) whose user-facing name is set to "Feld", the same
' value SystemNameField already sets.
Namespace FieldTypes

  Public Class FieldNameField
    Inherits SystemNameField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable)

      MyBase.FriendlyName = "Feld"
    End Sub

  End Class

End Namespace
