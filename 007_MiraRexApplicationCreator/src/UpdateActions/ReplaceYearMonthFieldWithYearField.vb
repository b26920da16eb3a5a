' Replaces a year-month field by a year field, computing each year as the stored value divided by
' 100.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions
	Public Class ReplaceYearMonthFieldWithYearField
		Inherits ReplaceFieldUsingCalculationBase

#Region "Constructors"
		Public Sub New(ByVal oldYearMonthField As YearMonthField, ByVal newYearField As YearField)
			MyBase.New(oldYearMonthField, newYearField, "{0} / 100")

			' Example: an old minimum of 190001 gives 190001 \ 100 = 1900, so the year field's
			' minimum may not exceed 1900.
			If newYearField.MinValue > oldYearMonthField.MinValue \ 100 Then Throw New ArgumentException("newYearField would have a greater MinValue than the old field's minimal year.")
			If newYearField.MaxValue < oldYearMonthField.MaxValue \ 100 Then Throw New ArgumentException("newYearField would have a smaller MaxValue than the old field's maximal year.")
		End Sub
#End Region
	End Class
End Namespace
