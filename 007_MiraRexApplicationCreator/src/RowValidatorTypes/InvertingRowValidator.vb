Namespace RowValidatorTypes
    ''' <summary>
    ''' Negiert einen RowValidator. Wenn der validatorToInvert einen Fehler wirft, so wird eine leere Errormessage auf args
    ''' gesetzt. Wirft der validatorToInvert keinen Fehler, so wird die als Parameter errorMessage übergebene Nachricht auf Args
    ''' gesetzt, so dass dieser Validator einen Fehler wirft.
    ''' </summary>
    Public Class InvertingRowValidator
        Inherits NestedRowValidatorBase

        ''' <summary>
        ''' The Validator to Execute.
        ''' </summary>
        Public ReadOnly Property ValidatorToInvert() As RowValidatorBase

        ''' <summary>
        ''' The Action is copied from the inner validator, so the inverted check warns or aborts
        ''' just as the inner one would.
        ''' </summary>
        Public Sub New(ByVal errorMessage As String, ByVal validatorToInvert As RowValidatorBase)
            MyBase.New(validatorToInvert.Action, errorMessage)
            _ValidatorToInvert = validatorToInvert
        End Sub

        ''' <summary>
        ''' Valid exactly when the inner validator produced a non-empty message.
        ''' </summary>
        Protected Overrides Function IsValid(ByVal args As CheckRowArgs) As Boolean
            ValidatorToInvert.CheckRow(args)
            Return args.ErrorMessage.Length > 0
        End Function

        Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
            Dim cb As New ConditionBuilder()
            ValidatorToInvert.AddSqlServerCheckExpression(cb)
            ' An inner validator with no SQL form adds no constraint at all, rather than NOT() of
            ' nothing.
            If cb.HasCondition Then conditionBuilder.AddExpression("NOT(" & cb.ToString() & ")")
        End Sub
    End Class
End Namespace
