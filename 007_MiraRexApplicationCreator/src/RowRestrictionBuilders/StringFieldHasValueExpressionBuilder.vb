Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  ''' <summary>
  ''' Both interface overloads delegate to the one private Check routine. The context-free form
  ''' simply passes Nothing as the table.
  ''' </summary>
  Public Class StringFieldHasValueExpressionBuilder
    Implements ITableDependentRowRestrictionExpressionBuilder, IRowRestrictionExpressionBuilder

    ''' <summary>
    ''' Parses ISSTRING(field, 'text') into an equality comparison between a StringField and a
    ''' string constant.
    ''' </summary>
    Private Function Check(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean
      Dim valueField As StringField = Nothing
      Dim demandedValue As String = String.Empty

      If builder.IdentifierFound("ISSTRING") Then
        With builder
          .SymbolExpected("("c)
          ' The generic form requests the field as a StringField, so valueField fits the
          ' comparison with a string constant built below.
          .FieldExpected(Of StringField)(table, valueField, False)
          .SymbolExpected(","c)
          ' Unlike the parentheses and comma, the string literal is consumed in two steps.
          ' StringExpected checks it, and NextSymbol moves past it once its text has been taken.
          .StringExpected()
          ' FoundString must be read before NextSymbol moves to the next symbol.
          demandedValue = .FoundString
          .NextSymbol()
          .SymbolExpected(")"c)

          ' For example, ISSTRING(Name, 'abc') becomes a FieldTerm for Name,
          ' ComparisonType.Equals, and a StringConstantTerm holding abc.
          expression = New ComparisonRowRestrictionExpression(
            New FieldTerm(valueField),
            ComparisonType.Equals,
            New StringConstantTerm(demandedValue)
          )

          Return True
        End With
      Else
        Return False
      End If
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      Return Check(builder, table, expression)
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      ' Nothing as the table means the field is resolved without a context table, as in the
      ' context-free overloads of the other builders.
      Return Check(builder, Nothing, expression)
    End Function
  End Class

End Namespace
