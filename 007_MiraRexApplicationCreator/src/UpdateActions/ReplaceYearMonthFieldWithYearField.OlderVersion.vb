' Builds an update action that replaces a year-month field with a year field by applying the
' calculation "{0} / 100" to the old values. It rejects a year field whose range cannot hold every
' year the old field allows.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
    ' <summary>
    ' Creates an UpdateAction which replaces a YearMonthField by a YearField.
    ' </summary>
    Public Class ReplaceYearMonthFieldWithYearField
        Inherits ReplaceFieldUsingCalculationBase

        Public Sub New(ByVal oldYearMonthField As YearMonthField, ByVal newYearField As YearField)
            MyBase.New(oldYearMonthField, newYearField, "{0} / 100")
            ' Integer division drops the month digits, e.g. an old MinValue of 190001 gives 1900,
            ' so a new MinValue of 1950 would throw here.
            If newYearField.MinValue > oldYearMonthField.MinValue \ 100 Then
                Throw New ArgumentException("newYearField would have a greater MinValue than the old field's minimal year.")
            End If
            If newYearField.MaxValue < oldYearMonthField.MaxValue \ 100 Then
                Throw New ArgumentException("newYearField would have a smaller MaxValue than the old field's maximal year.")
            End If
        End Sub

    End Class
End Namespace
