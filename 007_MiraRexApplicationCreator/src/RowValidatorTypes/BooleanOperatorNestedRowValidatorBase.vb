' Base for AND/OR combinations of row validators. It holds the children and the connecting
' operator, and each subclass decides in IsValid how the child results combine. It also joins the
' children's SQL Server check expressions into one expression using that operator.
Namespace RowValidatorTypes
	Public MustInherit Class BooleanOperatorNestedRowValidatorBase
		Inherits NestedRowValidatorBase

		Private myValidators() As RowValidatorBase, myOp As ConditionBuilder.ConnectingOperator

		''' <summary>
		''' Needs at least one validator, because the first one's Action becomes the combination's
		''' Action; a Nothing element or a child with a different Action throws ArgumentException.
		''' </summary>
		Protected Sub New(ByVal errorMessage As String, ByVal op As ConditionBuilder.ConnectingOperator, ByVal ParamArray validators As RowValidatorBase())
			MyBase.New(validators(0).Action, errorMessage)
            For Each v In validators
                If v Is Nothing Then Throw New ArgumentException("validators must not contain empty elements.")
                If v.Action <> validators(0).Action Then Throw New ArgumentException("RowValidators with different warn/error Actions cannot be combined.")
            Next
			myValidators = validators
			myOp = op
		End Sub

		Public ReadOnly Property Op() As ConditionBuilder.ConnectingOperator
			Get
				Return myOp
			End Get
		End Property

		Protected ReadOnly Property Validators() As IEnumerable(Of RowValidatorBase)
			Get
				Return myValidators
			End Get
		End Property

		Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
			' Each child renders into its own builder, so its whole condition becomes one operand
			' of the outer AND/OR.
			Dim cb As New ConditionBuilder(myOp)
			For Each v In Validators
				Dim cbInner As New ConditionBuilder()
				v.AddSqlServerCheckExpression(cbInner)
                ' An AND simply skips a child that has no expression, since the other conditions
                ' must still hold.
                If cbInner.HasCondition Then
                    cb.AddExpression(cbInner.ToString())
                ElseIf myOp = ConditionBuilder.ConnectingOperator.ConnectWithOr Then
                    ' for any validator with no database representation, the whole "OR" expression has no condition
                    Return
                End If
            Next
			' Nothing is added when no child produced an expression.
			If cb.HasCondition Then conditionBuilder.AddExpression(cb.ToString())
		End Sub
	End Class
End Namespace
