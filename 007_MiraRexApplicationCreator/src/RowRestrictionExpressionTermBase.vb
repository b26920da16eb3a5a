' Base for leaf terms of a row restriction, which have no sub-expressions. Derived classes supply
' the SQL text and the documentation, and Check does nothing unless overridden.
Imports MiraRex.ApplicationCreator.SqlServer


Public MustInherit Class RowRestrictionExpressionTermBase
  Implements IRowRestrictionExpression

  Protected Sub New()
  End Sub

  Public MustOverride Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition

  Public MustOverride Sub Document(ByVal documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document

  Public Overridable Sub Check() Implements IRowRestrictionExpression.Check
  End Sub

End Class
