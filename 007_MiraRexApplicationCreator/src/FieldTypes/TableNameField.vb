' A SystemNameField of 1 to 128 characters whose friendly name is replaced with "Datei".
Namespace FieldTypes
    Public Class TableNameField
        Inherits SystemNameField

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
            MyBase.New(name, isNullable)
            MyBase.FriendlyName = "Datei"
        End Sub
    End Class
End Namespace
