' Narrows the comparing base so both compared fields must be NumericField, and leaves the
' comparison and the messages to subclasses.
Namespace RowValidatorTypes
    Public MustInherit Class NumericComparingRowValidatorBase
        Inherits ComparingRowValidatorBase

        Protected Sub New( _
            ByVal action As RowValidatorAction, _
            ByVal firstField As NumericField, _
            ByVal secondField As NumericField, _
            ByVal comparison As ComparisonType)

            MyBase.New(action, firstField, secondField, comparison)
        End Sub
    End Class
End Namespace
