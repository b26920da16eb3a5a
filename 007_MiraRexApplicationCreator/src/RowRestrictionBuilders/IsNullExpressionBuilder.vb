Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  ''' <summary>
  ''' Parses ISNULL(field). The context-free form resolves the field without a table. The
  ''' table-dependent form resolves it against the context table.
  ''' </summary>
  Public Class IsNullExpressionBuilder
    Implements IRowRestrictionExpressionBuilder,
               ITableDependentRowRestrictionExpressionBuilder

    ''' <summary>
    ''' Returns False when the current identifier is not ISNULL, so the caller can try another
    ''' builder. Once ISNULL matches, the parentheses and the field are demanded through the
    ''' builder's Expected calls rather than tested.
    ''' </summary>
    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("ISNULL") Then
        Dim fieldToCheck As Field = Nothing

        With builder
          .SymbolExpected("("c)
          ' Passing Nothing as the table lets the field be resolved without a context table. The
          ' final False argument is the same in both overloads.
          .FieldExpected(Nothing, fieldToCheck, False)
          .SymbolExpected(")"c)
        End With

        ' The parsed field is wrapped in a FieldTerm, so IsNullExpression receives a term rather
        ' than the bare Field.
        expression = New IsNullExpression(New FieldTerm(fieldToCheck))

        Return True
      Else
        Return False
      End If
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("ISNULL") Then
        Dim fieldToCheck As Field = Nothing

        With builder
          .SymbolExpected("("c)
          ' This follows the same sequence as the context-free overload. The only difference is
          ' that the context table is passed here.
          .FieldExpected(table, fieldToCheck, False)
          .SymbolExpected(")"c)
        End With

        expression = New IsNullExpression(New FieldTerm(fieldToCheck))

        Return True
      Else
        Return False
      End If
    End Function
  End Class

End Namespace
