' Requires the second field to be filled whenever the first one is. This is checked in memory
' through CheckRow and as the equivalent SQL condition first IS NULL OR second IS NOT NULL.
Namespace RowValidatorTypes
    Public Class ImplicatedExistenceRowValidator
        Inherits TwoFieldsRowValidatorBase

        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal firstField As Field, _
            ByVal secondField As Field)
            MyBase.New(action, firstField, secondField)
        End Sub

        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            ' Me(args) is the default property and yields the first field's value. An empty first
            ' field always passes.
            If Not Convert.IsDBNull(Me(args)) And Convert.IsDBNull(SecondFieldValue(args)) Then
                Select Case Action
                    Case RowValidatorAction.Abort
                        args.ErrorMessage = GetErrorMessage( _
                            "Wenn {0} ausgefüllt ist, muss auch {1} ausgefüllt werden.")
                    Case RowValidatorAction.Warn
                        args.ErrorMessage = GetErrorMessage( _
                            "Wenn {0} ausgefüllt ist, sollte auch {1} ausgefüllt werden.")
                End Select
                ' Focus goes to the second field, the one the user must fill.
                args.FocusField = SecondField
            End If
        End Sub

        Public Overrides Sub AddSqlServerCheckExpression(ByVal conditionBuilder As ConditionBuilder)
            MyBase.AddSqlServerCheckExpression(conditionBuilder)

            conditionBuilder.AddExpression( _
                String.Format("{0} IS NULL OR {1} IS NOT NULL", _
                    FirstField.Name, SecondField.Name))
        End Sub
    End Class
End Namespace
