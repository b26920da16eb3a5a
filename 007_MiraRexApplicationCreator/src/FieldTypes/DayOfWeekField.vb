' Enumeration field whose entries are the seven weekdays, starting with Sunday. Each is added as
' an English name paired with its German name.
Namespace FieldTypes
Public Class DayOfWeekField

    Inherits EnumerationField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable)
        With Me.Entries
            .Add("Sunday", "Sonntag")
            .Add("Monday", "Montag")
            .Add("Tuesday", "Dienstag")
            .Add("Wednesday", "Mittwoch")
            .Add("Thursday", "Donnerstag")
            .Add("Friday", "Freitag")
            .Add("Saturday", "Samstag")
        End With ' Me.Entries
    End Sub

End Class
End Namespace
