' Passes a row only if every child leaves the error message empty, stopping at the first child
' that sets one; the inherited CheckRow then reports the fixed text "Error".
Namespace RowValidatorTypes
	Public Class AndNestedRowValidator
		Inherits BooleanOperatorNestedRowValidatorBase

		Public Sub New(ByVal ParamArray validators As RowValidatorBase())
			MyBase.New("Error", ConditionBuilder.ConnectingOperator.ConnectWithAnd, validators)
		End Sub

		Protected Overrides Function IsValid(ByVal args As CheckRowArgs) As Boolean
			For Each rv In Validators
				rv.CheckRow(args)
				If args.ErrorMessage.Length > 0 Then Return False
			Next
			Return True
		End Function
	End Class
End Namespace
