' Integer date part for months 1 through 12, shown with two digits. For the generated XML comment
' text, it describes a default close to today's month in relative words and otherwise falls back
' to the base text.
Namespace FieldTypes
Public Class MonthField

    Inherits DateTimePartField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable, 1, 12)
        Me.FormatString = "00"
    End Sub

    Protected Overrides Function DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
        If Me.HasDefault Then
            ' The difference is today's month minus the default, with no wrap across years. In
            ' March, a default of 1 gives 2 ("2 months before") and a default of 4 gives -1 ("1
            ' month after"). In January, a default of 12 gives -11 and takes the base text.
            Dim monthsBefore As Integer = DateTime.Today.Month - Me.DefaultValue
            If monthsBefore = 0 Then
                Return "Default value is the current month."
            ElseIf Math.Abs(monthsBefore) < 3 Then
                Dim monthsString As String
                Dim beforeAfter As String
                If Math.Abs(monthsBefore) = 1 Then
                    monthsString = "month"
                Else
                    monthsString = "months"
                End If
                If monthsBefore > 0 Then
                    beforeAfter = "before"
                Else
                    beforeAfter = "after"
                End If
                Return String.Format("Default value is {0} {1} {2} the current month.", Math.Abs(monthsBefore), monthsString, beforeAfter)
            End If
        End If
        Return MyBase.DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(namedObjectToUse)
    End Function
End Class
End Namespace
