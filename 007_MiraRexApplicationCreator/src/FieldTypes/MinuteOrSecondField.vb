' Time part for minutes or seconds 0 through 59, shown with two digits, so 5 displays as "05".
Namespace FieldTypes
Public Class MinuteOrSecondField

    Inherits DateTimePartField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable, 0, 59)
        Me.FormatString = "00"
    End Sub

End Class
End Namespace
