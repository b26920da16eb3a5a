' Integer date part for years, formatted with "0" and so without padding. Its three constructors
' differ in whether they take a maximum and a default. For the generated XML comment text, a
' default close to the current year is described in relative words, and anything else falls back
' to the base text.
Namespace FieldTypes
Public Class YearField

    Inherits DateTimePartField

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer, ByVal defaultValue As Integer)
        MyBase.New(name, isNullable, minValue, maxValue, defaultValue)
        Me.FormatString = "0"
    End Sub
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer, ByVal maxValue As Integer)
        MyBase.New(name, isNullable, minValue, maxValue)
        Me.FormatString = "0"
    End Sub
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minValue As Integer)
        ' Only a minimum is taken and the maximum is fixed at 2099. For example, a minimum of 1990
        ' allows 1990 through 2099.
        MyBase.New(name, isNullable, minValue, 2099)
        Me.FormatString = "0"
    End Sub

    Protected Overrides Function DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) As String
        If Me.HasDefault Then
            ' The difference is the current year minus the default. A default two years back gives
            ' 2 ("2 years before"), one year ahead gives -1 ("1 year after"), and three or more
            ' years away uses the base text.
            Dim yearsBefore As Integer = DateTime.Today.Year - Me.DefaultValue
            If yearsBefore = 0 Then
                Return "Default value is the current year."
            ElseIf Math.Abs(yearsBefore) < 3 Then
                Dim yearsString As String
                Dim beforeAfter As String
                If Math.Abs(yearsBefore) = 1 Then
                    yearsString = "year"
                Else
                    yearsString = "years"
                End If
                If yearsBefore > 0 Then
                    beforeAfter = "before"
                Else
                    beforeAfter = "after"
                End If
                Return String.Format("Default value is {0} {1} {2} the current year.", Math.Abs(yearsBefore), yearsString, beforeAfter)
            End If
        End If
        Return MyBase.DataGateGetDefaultValueRepresentationForFieldPropertyXmlCommentText(namedObjectToUse)
    End Function
End Class
End Namespace
