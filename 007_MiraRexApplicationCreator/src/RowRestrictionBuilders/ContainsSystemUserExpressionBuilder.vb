' Parses CURRENTUSER into a ContainsSystemUserExpression that targets either a whole table or one
' SystemUserNameField. The free form requires parentheses around a table name with an optional
' '.field' suffix. The table-dependent form takes its table from the caller, and there the
' parentheses holding a field are optional.
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowRestrictionBuilders

  Public Class ContainsSystemUserExpressionBuilder
    Implements IRowRestrictionExpressionBuilder,
               ITableDependentRowRestrictionExpressionBuilder


    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("CURRENTUSER") Then
        builder.SymbolExpected("("c)

        Dim systemUserTable As Table = Nothing

        builder.TableExpected(systemUserTable)

        ' With a dot, CURRENTUSER(T.f) targets field f of table T; without one, CURRENTUSER(T)
        ' targets table T itself.
        If builder.SymbolFound("."c) Then
          Dim userNameField As SystemUserNameField = Nothing

          builder.FieldExpected(Of SystemUserNameField)(systemUserTable, userNameField, False)

          expression = New ContainsSystemUserExpression(userNameField)
        Else
          expression = New ContainsSystemUserExpression(systemUserTable)
        End If

        builder.SymbolExpected(")"c)

        Return True
      Else
        Return False
      End If
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("CURRENTUSER") Then
        ' Here the bare keyword CURRENTUSER refers to the given table, and CURRENTUSER(f) refers
        ' to field f looked up in that table.
        If builder.SymbolFound("("c) Then
          Dim userNameField As SystemUserNameField = Nothing

          builder.FieldExpected(Of SystemUserNameField)(table, userNameField, False)
          builder.SymbolExpected(")"c)

          expression = New ContainsSystemUserExpression(userNameField)
        Else
          expression = New ContainsSystemUserExpression(table)
        End If

        Return True
      Else
        Return False
      End If

    End Function
  End Class

End Namespace
