' Parses EQUALS(field1, field2) into a FieldEqualsFieldExpression. Both overloads run Check and
' report success by whether an expression was built, so a pair rejected by validation returns
' False.
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  Public Class FieldEqualsFieldExpressionBuilder
    Implements ITableDependentRowRestrictionExpressionBuilder, IRowRestrictionExpressionBuilder

    Private Sub Check(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression)
      Dim firstField As Field = Nothing
      Dim secondField As Field = Nothing

      ' Cleared first so that the callers' IsNot Nothing test fails whenever the validation below
      ' rejects the pair.
      expression = Nothing

      With builder
        .SymbolExpected("("c)
        .FieldExpected(table, firstField, False)
        .SymbolExpected(","c)
        ' The second field is always looked up without a table context, unlike the first.
        .FieldExpected(Nothing, secondField, True)
        .SymbolExpected(")"c)

        ' There are two rejections: the same field on both sides, as in EQUALS(a, a), and fields
        ' whose SqlServerMainTypeName values differ.
        If firstField Is secondField Then
          .YieldError(firstField.ToString() & " is always equal to itself.")
        ElseIf firstField.SqlServerMainTypeName <> secondField.SqlServerMainTypeName Then
          .YieldError(firstField.ToString() & " and " & secondField.ToString() & " have different SQL Server types.")
        Else
          expression = New FieldEqualsFieldExpression(firstField, secondField)
        End If
      End With
    End Sub

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("EQUALS") Then
        Check(builder, table, expression)

        Return expression IsNot Nothing
      Else
        Return False
      End If
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("EQUALS") Then
        Check(builder, Nothing, expression)

        Return expression IsNot Nothing
      Else
        Return False
      End If
    End Function
  End Class

End Namespace
