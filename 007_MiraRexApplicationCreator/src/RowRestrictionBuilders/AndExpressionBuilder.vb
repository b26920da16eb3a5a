' Parses the AND keyword and its parenthesised, comma-separated sub-expressions into an
' AndExpression by calling the shared base-class routines, once for free and once for
' table-dependent sub-expressions.
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  Public Class AndExpressionBuilder
    Inherits RowRestrictionLogicalMultiOpExpressionBuilderBase


    Public Overloads Overrides Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean
      ' A fresh AndExpression is passed on each call because the base class fills and returns this
      ' very template.
      Return MyBase.CheckExpression(
        builder,
        "AND",
        New AndExpression(), expression
      )
    End Function

    Public Overloads Overrides Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean
      Return MyBase.CheckTableDependentExpression(
        builder,
        "AND",
        table, New AndExpression(), expression
      )
    End Function
  End Class

End Namespace
