Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  ''' <summary>
  ''' Parses NOT(expr) with exactly one operand. The table-dependent form keeps the context table
  ''' for the operand.
  ''' </summary>
  Public Class NotExpressionBuilder
    Implements IRowRestrictionExpressionBuilder, ITableDependentRowRestrictionExpressionBuilder

    ''' <summary>
    ''' Only one operand is read between the parentheses and no comma is consumed. An input such as
    ''' NOT(a, b) therefore reaches the closing-parenthesis check while the comma is still the
    ''' current symbol.
    ''' </summary>
    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      ' notArg is filled ByRef by the operand parse before the NotExpression is built around it.
      Dim notArg As IRowRestrictionExpression = Nothing

      With builder
        If .IdentifierFound("NOT") Then
          .SymbolExpected("("c)
          ' The operand is parsed through the builder itself, so it can be any expression the
          ' builder recognises.
          .ExpressionExpected(notArg)
          .SymbolExpected(")"c)
          expression = New NotExpression(notArg)

          Return True
        Else
          Return False
        End If
      End With
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      Dim notArg As IRowRestrictionExpression = Nothing

      With builder
        If .IdentifierFound("NOT") Then
          .SymbolExpected("("c)
          ' Passing the table on makes field references inside the negated operand resolve against
          ' the same context table as the outer expression.
          .TableDependentExpressionExpected(table, notArg)
          .SymbolExpected(")"c)
          expression = New NotExpression(notArg)

          Return True
        Else
          Return False
        End If
      End With
    End Function
  End Class

End Namespace
