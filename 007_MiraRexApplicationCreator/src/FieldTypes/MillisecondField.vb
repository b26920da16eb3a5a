' Time part for milliseconds 0 through 999, formatted with "0" and so without padding: 7 displays
' as "7".
Namespace FieldTypes
Public Class MillisecondField

    Inherits DateTimePartField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable, 0, 999)
        Me.FormatString = "0"
    End Sub

End Class
End Namespace
