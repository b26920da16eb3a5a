' Base class for numeric calculation rules. After passing the fields on to the base rule, its
' constructor rejects an empty field list, any Nothing entry, and any field whose table differs
' from the first field's table.
Imports MiraRex.ApplicationCreator.FieldTypes
Namespace FieldBasedBusinessRuleTypes
Public MustInherit Class NumericCalculatorBase
    Inherits FieldBasedBusinessRuleBase

    Protected Sub New(ByVal ParamArray fields() As NumericField)
        MyBase.New(fields)
        If fields.Length = 0 Then Throw New ArgumentNullException("fields")
        If Array.IndexOf(fields, Nothing) >= 0 Then Throw New ArgumentException("fields must not contain Null values.")
        For Each field As Field In fields
            If field.Parent IsNot fields(0).Parent Then Throw New ArgumentException("fields must contain fields from the same table only.")
        Next
    End Sub

End Class
End Namespace
