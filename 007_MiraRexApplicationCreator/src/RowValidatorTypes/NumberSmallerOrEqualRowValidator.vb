' Fails a row when the first numeric field is greater than the second, and passes rows where
' either field is null.
Namespace RowValidatorTypes
    Public Class NumberSmallerOrEqualRowValidator
        Inherits NumericComparingRowValidatorBase

        Public Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal firstField As NumericField, _
            ByVal secondField As NumericField)
            MyBase.New(action, firstField, secondField, ComparisonType.SmallerOrEqual)
        End Sub

        Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
            ' {0} and {1} receive the first and second field's friendly names.
            CheckValues(args, _
                "{0} muss kleiner als oder gleich {1} sein.", _
                "{0} sollte kleiner als oder gleich {1} sein.")
        End Sub
    End Class
End Namespace
