' Enforces a rule between two boolean fields: when the first field holds the triggering value, the
' second field must hold the needed value. CheckRow applies the rule to a row in memory and builds
' a German message. AddSqlServerCheckExpression adds the same rule as a SQL Server condition after
' the base class's own expression.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Public Class BooleanForcesBooleanRowValidator
	Inherits TwoFieldsRowValidatorBase

	Private Function UserFormattedBoolean(ByVal b As Boolean) As String
		If b Then
			Return "aktiviert"
		Else
			Return "deaktiviert"
		End If
	End Function

	Private Function SqlFormattedBoolean(ByVal b As Boolean) As String
		If b Then
			Return "1"
		Else
			Return "0"
		End If
	End Function

#Region "New"

		Public Sub New(ByVal action As RowValidatorAction, ByVal firstField As BooleanField, ByVal triggeringFirstValue As Boolean, ByVal secondField As BooleanField, ByVal neededSecondValue As Boolean)
			MyBase.New(action, firstField, secondField)
			myTriggeringFirstValue = triggeringFirstValue
			myNeededSecondValue = neededSecondValue
		End Sub

#End Region


		Private myTriggeringFirstValue As Boolean
		Public ReadOnly Property TriggeringFirstValue() As Boolean
			Get
				Return myTriggeringFirstValue
			End Get
		End Property

		Private myNeededSecondValue As Boolean
		Public ReadOnly Property NeededSecondValue() As Boolean
			Get
				Return myNeededSecondValue
			End Get
		End Property

		Public Function FirstBooleanValue(ByVal args As CheckRowArgs) As Boolean
			Return CBool(Me(args))
		End Function

		Public Function SecondBooleanValue(ByVal args As CheckRowArgs) As Boolean
			Return CBool(SecondFieldValue(args))
		End Function

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			' Only one combination fails: the first field equals the trigger and the second
			' differs from the needed value. For example, trigger True and needed False rejects a
			' row holding True and True.
			If FirstBooleanValue(args) = myTriggeringFirstValue AndAlso SecondBooleanValue(args) <> myNeededSecondValue Then
				Select Case Me.Action
					Case RowValidatorAction.Warn
						' ErrorMessage holds only the verb for a moment; the statement after the
						' Select folds it into the full sentence.
						args.ErrorMessage = "sollte"
					Case RowValidatorAction.Abort
						args.ErrorMessage = "muss"
				End Select

				args.ErrorMessage = String.Format("Wenn '{0}' {1} ist, {2} '{3}' {4} sein.", FirstField.FriendlyName, UserFormattedBoolean(myTriggeringFirstValue), args.ErrorMessage, SecondField.FriendlyName, UserFormattedBoolean(myNeededSecondValue))
			End If
		End Sub

		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			MyBase.AddSqlServerCheckExpression(conditionBuilder)
			' The rule is rewritten as "first is not the trigger OR second is the needed value".
			' With trigger True and needed False this gives "A = 0 OR B = 0".
			conditionBuilder.AddExpression(String.Format("{0} = {1} OR {2} = {3}", FirstField.Name, SqlFormattedBoolean(Not myTriggeringFirstValue),  SecondField.Name, SqlFormattedBoolean(myNeededSecondValue)))
		End Sub

	End Class

End Namespace
