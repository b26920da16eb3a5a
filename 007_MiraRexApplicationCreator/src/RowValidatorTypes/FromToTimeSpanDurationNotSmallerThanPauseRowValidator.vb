' Tick-based form of the pause rule, in which from and to both hold tick counts, so the duration
' is a plain subtraction.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Public Class FromToTimeSpanDurationNotSmallerThanPauseRowValidator
		Inherits FromToDurationNotSmallerThanPauseRowValidatorBase(Of TimeSpanTickField, Long)

		Public Sub New(ByVal fromField As TimeSpanTickField, ByVal toField As TimeSpanTickField, ByVal action As RowValidatorAction, ByVal ParamArray pauseFields As TimeSpanTickField())
			MyBase.New(fromField, toField, action, pauseFields)
		End Sub

		''' <summary>
		''' For example, from 9 hours and to 17 hours in ticks gives an 8-hour span; a to value
		''' before the from value gives a negative span.
		''' </summary>
		Protected Overrides Function GetFromToDuration(ByVal fromValue As Long, ByVal toValue As Long) As TimeSpan
			Return New TimeSpan(toValue - fromValue)
		End Function

		Protected Overrides Function GetSqlServerFromToRangeInTicksExpression() As String
			Return String.Format("{1} - {0}", FromField.Name, ToField.Name)
		End Function
	End Class
End Namespace
