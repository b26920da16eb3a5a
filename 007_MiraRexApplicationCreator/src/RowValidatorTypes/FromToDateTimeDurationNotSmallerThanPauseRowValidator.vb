Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	''' <summary>
	''' Specializes the pause-duration validator base for DateTimeField columns by supplying both
	''' the in-memory span and an equivalent SQL Server expression.
	''' </summary>
	Public Class FromToDateTimeDurationNotSmallerThanPauseRowValidator
		Inherits FromToDurationNotSmallerThanPauseRowValidatorBase(Of DateTimeField, Date)

		Public Sub New(ByVal fromField As DateTimeField, ByVal toField As DateTimeField, ByVal action As RowValidatorAction, ByVal ParamArray pauseFields As TimeSpanTickField())
			MyBase.New(fromField, toField, action, pauseFields)
		End Sub

		''' <summary>
		''' Date subtraction yields a TimeSpan; for example, 08:00 to 09:30 gives 1.5 hours, and a
		''' toValue earlier than fromValue gives a negative span.
		''' </summary>
		Protected Overrides Function GetFromToDuration(ByVal fromValue As Date, ByVal toValue As Date) As TimeSpan
			Return toValue - fromValue
		End Function

		''' <summary>
		''' The appended ".0" keeps the multiplication in floating point before the BIGINT
		''' conversion.
		''' </summary>
		Protected Overrides Function GetSqlServerFromToRangeInTicksExpression() As String
			' CONVERT(FLOAT, datetime) gives days, and multiplying by TicksPerDay
			' (864,000,000,000) gives ticks. For example, 1.5 hours is 0.0625 days, or
			' 54,000,000,000 ticks.
			Return String.Format("CONVERT(BIGINT, (CONVERT(FLOAT, {1}) - CONVERT(FLOAT, {0})) * {2}.0)", FromField.Name, ToField.Name, TimeSpan.TicksPerDay.ToString)
		End Function
	End Class
End Namespace
