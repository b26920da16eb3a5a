' Limits how many calendar days the second date may lie after the first, in CheckRow and in a SQL
' Server check expression. In both, a missing value on either side lets the row pass. A second
' date before the first gives a negative day count and also passes.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes

	Public Class DateRangeNotTooLongRowValidator
		Inherits TwoFieldsRowValidatorBase

		Public ReadOnly Property MaximumNumberOfDays() As Integer
			Get
				Return Me._MaximumNumberOfDays
			End Get
		End Property
		''' <summary>
		''' Not negative, as the constructor checks; 0 means both dates must fall on the same
		''' calendar day.
		''' </summary>
		Private ReadOnly _MaximumNumberOfDays As Integer

		Public Sub New(ByVal action As RowValidatorAction, ByVal fromDateTimeField As DateTimeField, ByVal toDateTimeField As DateTimeField, ByVal maximumNumberOfDays As Integer)
			MyBase.New(action, fromDateTimeField, toDateTimeField)
			If maximumNumberOfDays < 0 Then
				Throw New ArgumentOutOfRangeException("maximumNumberOfDays", "maximumNumberOfDays must not be negative.")
			End If
			Me._MaximumNumberOfDays = maximumNumberOfDays
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			' Empty values skip the check. The midnights crossed are counted, like DATEDIFF(D, ...)
			' in the constraint: day 1 18:00 to day 3 09:00 gives 2.
			If Not (Convert.IsDBNull(Me(args)) Or Convert.IsDBNull(SecondFieldValue(args))) Then
				'--- Nur prüfen, wenn beide Werte angegeben sind.
				If (CDate(SecondFieldValue(args)).Date - CDate(Me(args)).Date).Days > Me.MaximumNumberOfDays Then
					' Abort words the message as "darf nicht" (must not), and any other action as
					' "sollte nicht" (should not).
					Dim recommandation As String
					If Action = RowValidatorAction.Abort Then
						recommandation = "darf"
					Else
						recommandation = "sollte"
					End If
					args.ErrorMessage = String.Format("Das Feld {0} {1} nicht mehr als {2:N0} Tage hinter {3} liegen.", SecondField.FriendlyName, recommandation, Me.MaximumNumberOfDays, FirstField.FriendlyName)
					args.FocusField = Me.SecondField
				End If
			End If
		End Sub

		''' <summary>
		''' Nullable fields add an "IS NULL" alternative, OR'ed with the DATEDIFF limit. With a
		''' limit of 7, day 1 to day 9 gives 8 and fails, while a null date passes.
		''' </summary>
		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			MyBase.AddSqlServerCheckExpression(conditionBuilder)
			Dim nullableExpression As New ApplicationCreator.ConditionBuilder(ApplicationCreator.ConditionBuilder.ConnectingOperator.ConnectWithOr)
			If Me.FirstField.IsNullable Then
				nullableExpression.AddExpression(String.Concat(FirstField.Name, " IS NULL"))
			End If
			If Me.SecondField.IsNullable Then
				nullableExpression.AddExpression(String.Concat(SecondField.Name, " IS NULL"))
			End If
			' DATEDIFF counts midnight crossings, as CheckRow does: 23:00 to 01:00 the next day
			' counts as 1.
			nullableExpression.AddExpression(String.Format("DATEDIFF(D, {0}, {1}) <= {2}", FirstField.Name, SecondField.Name, Me.MaximumNumberOfDays))
			conditionBuilder.AddExpression(nullableExpression.ToString)
		End Sub

	End Class

End Namespace
