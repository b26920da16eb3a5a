' SystemNameField variant (1–128 characters) whose user-facing name is changed to "Datei".
Namespace FieldTypes

  Public Class TableNameField
    Inherits SystemNameField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

      MyBase.New(name, isNullable)

      MyBase.FriendlyName = "Datei"
    End Sub

  End Class

End Namespace
