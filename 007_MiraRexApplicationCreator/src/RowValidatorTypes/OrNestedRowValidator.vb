' Passes a row if any child leaves the error message empty, and stops at that child. The message
' is cleared before each child so an earlier failure does not count; if all children fail, the
' given errorMessage is reported.
Namespace RowValidatorTypes
	Public Class OrNestedRowValidator
		Inherits BooleanOperatorNestedRowValidatorBase

		Public Sub New(ByVal errorMessage As String, ByVal ParamArray validators As RowValidatorBase())
			MyBase.New(errorMessage, ConditionBuilder.ConnectingOperator.ConnectWithOr, validators)
		End Sub

		Protected Overrides Function IsValid(ByVal args As CheckRowArgs) As Boolean
			For Each rv In Validators
				args.ErrorMessage = String.Empty
				rv.CheckRow(args)
				If args.ErrorMessage.Length = 0 Then Return True
			Next
			Return False
		End Function
	End Class
End Namespace
