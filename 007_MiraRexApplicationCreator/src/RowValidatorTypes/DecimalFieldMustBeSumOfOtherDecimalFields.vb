' Requires a decimal field to equal the sum of one or more other decimal fields in the same row.
' CheckRow compares the values in memory, names every addend in a German message and puts the
' focus on the sum field. AddSqlServerCheckExpression adds a matching SQL condition, but only when
' the action is Abort.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Public Class DecimalFieldMustBeSumOfOtherDecimalFields
		Inherits RowValidatorBase

		Private _SumField As DecimalField
		Public ReadOnly Property SumField() As DecimalField
			Get
				Return _SumField
			End Get
		End Property

		Private myFieldsToAdd() As DecimalField

		Public Sub New(ByVal action As RowValidatorAction, ByVal sumField As DecimalField, ByVal ParamArray fieldsToAdd() As DecimalField)
			MyBase.New(action)

			If sumField Is Nothing Then Throw New ArgumentNullException("sumField")
			' An empty ParamArray is rejected just like Nothing, so at least one addend always
			' exists for the message and SQL builders to start with.
			If fieldsToAdd Is Nothing OrElse fieldsToAdd.Length = 0 Then Throw New ArgumentNullException("fieldsToAdd")

			_SumField = sumField
			myFieldsToAdd = fieldsToAdd
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			If args Is Nothing Then Throw New ArgumentNullException("args")

			Dim shouldBeSum As Decimal
			Dim isSum As Object = args.Row(Me.SumField.Name)
			' A null sum skips the check entirely, while null addends count as zero. So a sum of
			' 10 with addends 4 and null fails, because 4 differs from 10.
			If Not Convert.IsDBNull(isSum) Then
				For Each eachFieldToAdd As Field In myFieldsToAdd
					If Not Convert.IsDBNull(args.Row(eachFieldToAdd.Name)) Then
						shouldBeSum += CDec(args.Row(eachFieldToAdd.Name))
					End If
				Next
				If CDec(isSum) <> shouldBeSum Then
					Dim msg As New Text.StringBuilder()
					For Each eachFieldToAdd As Field In myFieldsToAdd
						If msg.Length = 0 Then
							msg.Append("Das Feld '")
							msg.Append(Me.SumField.FriendlyName)
							Select Case Me.Action
								Case RowValidatorAction.Warn
									msg.Append("' sollte")
								Case RowValidatorAction.Abort
									msg.Append("' muss")
							End Select
							msg.Append(" mit der Summe der Felder '")
						Else
							msg.Append("' und '")
						End If
						msg.Append(eachFieldToAdd.FriendlyName)

					Next
					msg.Append("' übereinstimmen.")
					args.ErrorMessage = msg.ToString
					args.FocusField = Me.SumField
				End If
			End If
		End Sub

		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			If conditionBuilder Is Nothing Then Throw New ArgumentNullException("conditionBuilder")

			If Me.Action = RowValidatorAction.Abort Then
				Dim s As New Text.StringBuilder()
				For Each eachFieldToAdd As DecimalField In myFieldsToAdd
					' The first pass writes the left side and each later pass adds " + ". With sum
					' S and addends A and B the result is "COALESCE(S, 0) = COALESCE(A, 0) +
					' COALESCE(B, 0)".
					If s.Length = 0 Then
						s.Append("COALESCE(")
						s.Append(Me.SumField.Name)
						s.Append(", 0) = ")
					Else
						s.Append(" + ")
					End If
					s.Append("COALESCE(")
					s.Append(eachFieldToAdd.Name)
					s.Append(", 0)")
				Next
				conditionBuilder.AddExpression(s.ToString)
			End If
		End Sub

	End Class
End Namespace
