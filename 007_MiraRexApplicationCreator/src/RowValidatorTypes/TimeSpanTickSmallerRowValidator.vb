' Requires the first time span to be strictly smaller than the second. The base CheckValues does
' the comparison, given a German template worded as a rule and one as a recommendation.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes

	Public Class TimeSpanTickSmallerRowValidator
		Inherits TimeSpanTickComparingRowValidatorBase

		Public Sub New(ByVal action As RowValidatorAction, ByVal firstField As TimeSpanTickField, ByVal secondField As TimeSpanTickField)
			MyBase.New(action, firstField, secondField, ComparisonType.Smaller)
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			Me.CheckValues(args, "{0} muss vor {1} liegen.", "{0} sollte vor {1} liegen.")
		End Sub

	End Class

End Namespace
