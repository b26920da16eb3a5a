Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  ''' <summary>
  ''' OR(a, b, ...). A new OrExpression is created per call, so operands never mix.
  ''' </summary>
  Public Class OrExpressionBuilder
    Inherits RowRestrictionLogicalMultiOpExpressionBuilderBase

    ''' <summary>
    ''' The base class matches the OR keyword and fills the fresh OrExpression passed here with
    ''' operands. expression receives the result only when the keyword is found.
    ''' </summary>
    Public Overrides Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean
      Return MyBase.CheckExpression(
        builder,
        "OR",
        New OrExpression, expression
      )
    End Function

    ''' <summary>
    ''' This matches the context-free overload, except that the context table is handed to the base
    ''' so the operands are parsed against it.
    ''' </summary>
    Public Overrides Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean
      Return MyBase.CheckTableDependentExpression(
        builder,
        "OR",
        table, New OrExpression, expression
      )
    End Function
  End Class

End Namespace
