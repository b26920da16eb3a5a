' Base for logical operators over a list of sub-expressions. The Expressions collection holds the
' operands in order. GetGenericSqlServerCondition joins their SQL text with a keyword, Check
' recurses into each operand, and Document writes them as a bracketed block headed by
' OperatorSymbol. Derived classes supply the SQL text and the symbol.
Imports MiraRex.ApplicationCreator.SqlServer


Public MustInherit Class RowRestrictionExpressionLogicalMultiOpBase
  Implements IRowRestrictionExpression

  Private myExpressions As New RowRestrictionExpressionCollection

  Protected Sub New()
  End Sub

  ''' <summary>
  ''' This is the two-operand form. Both operands go through the collection's Add, so the
  ''' collection's rules apply to Nothing or repeated operands.
  ''' </summary>
  Protected Sub New(ByVal expression1 As IRowRestrictionExpression, ByVal expression2 As IRowRestrictionExpression)
    Me.myExpressions.Add(expression1)
    Me.myExpressions.Add(expression2)
  End Sub


  Public ReadOnly Property Expressions As RowRestrictionExpressionCollection
    Get
      Return myExpressions
    End Get
  End Property


  ''' <summary>
  ''' For example, operands a, b and c with the keyword AND give "(a AND b AND c)". An empty list
  ''' yields only ")".
  ''' </summary>
  Protected Function GetGenericSqlServerCondition(ByVal keyword As String, ByVal args As GetSqlServerConditionArgs) As String
    Dim result As New Text.StringBuilder
    Dim first As Boolean = True

    For Each expression As IRowRestrictionExpression In myExpressions
      If (first) Then
        result.Append("("c)
        first = False
      Else
        result.Append(" "c)
        result.Append(keyword)
        result.Append(" "c)
      End If
      result.Append(expression.GetSqlServerCondition(args))
    Next
    result.Append(")"c)

    Return result.ToString()
  End Function

  Public MustOverride Function GetSqlServerCondition(ByVal args As GetSqlServerConditionArgs) As String Implements ISqlServerCondition.GetSqlServerCondition

  Public Overridable Sub Check() Implements IRowRestrictionExpression.Check
    For Each expression As IRowRestrictionExpression In myExpressions
      expression.Check()
    Next
  End Sub

  Public MustOverride ReadOnly Property OperatorSymbol As String

  Public Sub Document(ByVal documenter As RowRestrictionDocumenter) Implements IRowRestrictionExpression.Document
    Dim first As Boolean = True
    documenter.BeginParanthesisBlock(Me.OperatorSymbol)
    For Each expression As IRowRestrictionExpression In myExpressions
      If (first) Then
        first = False
      Else
        ' The separator comma goes between operands, never before the first one.
        documenter.WriteSeparatorLine()
      End If

      documenter.Indent()
      expression.Document(documenter)
      documenter.NewLine()
    Next
    documenter.EndParanthesis()
  End Sub
End Class
