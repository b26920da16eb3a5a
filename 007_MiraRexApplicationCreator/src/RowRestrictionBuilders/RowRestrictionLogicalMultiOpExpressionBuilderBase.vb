' Shared parsing for keyword-led logical operators of the form KEYWORD(expr, expr, ...). After the
' keyword and '(' it reads sub-expressions separated by commas, adds each one to the given
' template's Expressions list, expects ')' and returns the filled template. CheckExpression parses
' free sub-expressions, and CheckTableDependentExpression parses each one against the same table.
' Derived classes supply the keyword and a new template from their ExpressionFound overrides.
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders


  Public MustInherit Class RowRestrictionLogicalMultiOpExpressionBuilderBase
    Implements IRowRestrictionExpressionBuilder, ITableDependentRowRestrictionExpressionBuilder

    Protected Function CheckExpression(builder As RowRestrictionBuilder, keyword As String, template As RowRestrictionExpressionLogicalMultiOpBase, ByRef expression As IRowRestrictionExpression) As Boolean
      Dim returnValue As Boolean
      Dim nextExpression As IRowRestrictionExpression = Nothing

      With builder
        If .IdentifierFound(keyword) Then
          .SymbolExpected("("c)

          ' Do...Loop While always parses at least one sub-expression before it looks for a comma;
          ' AND(a, b) adds two entries.
          Do
            builder.ExpressionExpected(nextExpression)

            template.Expressions.Add(nextExpression)
          Loop While builder.SymbolFound(","c)

          .SymbolExpected(")"c)

          expression = template
          returnValue = True
        Else
          returnValue = False
        End If
      End With

      Return returnValue
    End Function

    Protected Function CheckTableDependentExpression(builder As RowRestrictionBuilder, keyword As String, table As Table, template As RowRestrictionExpressionLogicalMultiOpBase, ByRef expression As IRowRestrictionExpression) As Boolean
      Dim returnValue As Boolean
      Dim nextExpression As IRowRestrictionExpression = Nothing

      With builder
        If .IdentifierFound(keyword) Then
          .SymbolExpected("("c)

          Do
            builder.TableDependentExpressionExpected(table, nextExpression)

            template.Expressions.Add(nextExpression)
          Loop While builder.SymbolFound(","c)

          .SymbolExpected(")"c)

          ' The template instance itself is returned, so callers must pass a new one on every
          ' call.
          expression = template
          returnValue = True
        Else
          returnValue = False
        End If
      End With

      Return returnValue
    End Function

    Public MustOverride Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound

    Public MustOverride Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
  End Class

End Namespace
