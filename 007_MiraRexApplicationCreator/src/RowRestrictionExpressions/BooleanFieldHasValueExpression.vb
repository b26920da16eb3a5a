' Restricts rows to those whose boolean field equals the demanded value, by comparing a field term
' to a constant term for equality.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowRestrictionExpressions

  Public Class BooleanFieldHasValueExpression
    Inherits ComparisonRowRestrictionExpression

    Public Sub New([field] As BooleanField, demandedValue As Boolean)
      MyBase.New(New FieldTerm([field]), ComparisonType.Equals, New BooleanConstantTerm(demandedValue))
    End Sub

  End Class
End Namespace
