' A SystemNameField, so 1 to 128 characters, whose friendly name is "Feld".
Namespace FieldTypes
    Public Class FieldNameField
        Inherits SystemNameField

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
            MyBase.New(name, isNullable)
            MyBase.FriendlyName = "Feld"
        End Sub
    End Class
End Namespace
