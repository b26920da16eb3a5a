' Recognises ISTRUE(field) and ISFALSE(field) and turns them into an equality comparison of a
' BooleanField with the constant True or False. Both entry points try the two keywords in that
' order and then share Check to read the parenthesised field; the table-dependent overload
' resolves the field in the given table, while the other passes Nothing as table.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  Public Class BooleanFieldHasValueExpressionBuilder
    Implements ITableDependentRowRestrictionExpressionBuilder, IRowRestrictionExpressionBuilder

    ''' <summary>
    ''' Expects exactly '(' field ')' with the field typed as BooleanField; for example ISFALSE(x)
    ''' yields the comparison x = False.
    ''' </summary>
    Private Sub Check(builder As RowRestrictionBuilder, table As Table, demandedValue As Boolean, ByRef expression As IRowRestrictionExpression)
      Dim boolField As BooleanField = Nothing

      With builder
        .SymbolExpected("("c)
        .FieldExpected(Of BooleanField)(table, boolField, False)
        .SymbolExpected(")"c)

        expression = New ComparisonRowRestrictionExpression(
          New FieldTerm(boolField),
          ComparisonType.Equals,
          New BooleanConstantTerm(demandedValue)
        )
      End With
    End Sub

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("ISTRUE") Then
        Check(builder, table, True, expression)

        Return True
      ElseIf builder.IdentifierFound("ISFALSE") Then
        Check(builder, table, False, expression)

        Return True
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Passes Nothing as table, so FieldExpected gets no table context for the field.
    ''' </summary>
    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      If builder.IdentifierFound("ISTRUE") Then
        Check(builder, Nothing, True, expression)

        Return True
      ElseIf builder.IdentifierFound("ISFALSE") Then
        Check(builder, Nothing, False, expression)

        Return True
      Else
        Return False
      End If
    End Function

  End Class

End Namespace
