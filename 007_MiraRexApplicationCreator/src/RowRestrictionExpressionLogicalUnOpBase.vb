' Base for logical operators on exactly one sub-expression. The constructor rejects Nothing, Check
' delegates to the operand, and Document writes the operand as a one-item block headed by
' OperatorSymbol. Derived classes supply the SQL text and the symbol.
Imports MiraRex.ApplicationCreator.SqlServer


Public MustInherit Class RowRestrictionExpressionLogicalUnOpBase
  Implements IRowRestrictionExpression

  Private myExpression As IRowRestrictionExpression

  Protected Sub New(ByVal expression As IRowRestrictionExpression)
    If (expression Is Nothing) Then
      Throw New ArgumentNullException("expression")
    End If

    myExpression = expression
  End Sub

  Public ReadOnly Property Expression As IRowRestrictionExpression
    Get
      Return myExpression
    End Get
  End Property

  Public MustOverride Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition

  Public Overridable Sub Check() Implements IRowRestrictionExpression.Check
    myExpression.Check()
  End Sub

  Public MustOverride ReadOnly Property OperatorSymbol As String

  Public Sub Document(ByVal documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document
    ' This uses the same block layout as the multi-operand base, with no separator lines.
    documenter.BeginParanthesisBlock(OperatorSymbol)
    documenter.Indent()
    myExpression.Document(documenter)
    documenter.NewLine()
    documenter.EndParanthesis()
  End Sub
End Class
