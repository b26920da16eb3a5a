' Integer time part for hours 0 through 23, shown with two digits, so 9 displays as "09".
Namespace FieldTypes
Public Class HourField

    Inherits DateTimePartField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable, 0, 23)
        Me.FormatString = "00"
    End Sub

End Class
End Namespace
