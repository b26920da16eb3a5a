' A text field of 1 to 128 characters whose friendly name is set to "Feld".
Namespace FieldTypes
    Public Class SystemNameField
        Inherits StringField

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
            MyBase.New(name, isNullable, 1, 128)
            MyBase.FriendlyName = "Feld"
        End Sub
    End Class
End Namespace
