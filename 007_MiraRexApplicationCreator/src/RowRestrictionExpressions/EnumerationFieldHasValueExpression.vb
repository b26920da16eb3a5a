' Restricts rows to those whose enumeration field equals the demanded entry, by comparing a field
' term to an enumeration constant term for equality.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowRestrictionExpressions

  Public Class EnumerationFieldHasValueExpression
    Inherits ComparisonRowRestrictionExpression

    Public Sub New([field] As EnumerationField, demandedValue As EnumerationField.Entry)
      MyBase.New(New FieldTerm([field]), ComparisonType.Equals, New EnumerationConstantTerm(demandedValue))
    End Sub

  End Class
End Namespace
