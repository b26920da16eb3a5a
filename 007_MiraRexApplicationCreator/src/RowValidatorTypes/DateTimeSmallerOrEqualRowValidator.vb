' Requires the first date-time to be at or before the second. The comparison and message handling
' are left to the base CheckValues, which gets two German templates: a hard rule and a
' recommendation.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes

	Public Class DateTimeSmallerOrEqualRowValidator
		Inherits DateTimeComparingRowValidatorBase

		Public Sub New(ByVal action As RowValidatorAction, ByVal firstField As DateTimeField, ByVal secondField As DateTimeField)
			MyBase.New(action, firstField, secondField, ComparingRowValidatorBase.ComparisonType.SmallerOrEqual)
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			Me.CheckValues(args, "{0} kann nicht nach {1} liegen.", "{0} sollte nicht nach {1} liegen.")
		End Sub

	End Class

End Namespace
