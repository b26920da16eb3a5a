' Integer date part limited to 1 through 31 and shown with two digits, so 7 displays as "07".
Namespace FieldTypes
Public Class DayOfMonthField

    Inherits DateTimePartField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable, 1, 31)
        Me.FormatString = "00"
    End Sub

End Class
End Namespace
