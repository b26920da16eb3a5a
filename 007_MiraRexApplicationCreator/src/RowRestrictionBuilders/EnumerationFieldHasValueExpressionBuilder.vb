' Parses ISENUM(field, entry) into an equality comparison between an EnumerationField and one of
' its entries. Both interface overloads delegate to Check, which returns False when the keyword is
' absent. The table-dependent overload resolves the field in the given table; the other passes
' Nothing.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  Public Class EnumerationFieldHasValueExpressionBuilder
    Implements ITableDependentRowRestrictionExpressionBuilder, IRowRestrictionExpressionBuilder

    Private Function Check(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean
      Dim enumField As EnumerationField = Nothing

      If builder.IdentifierFound("ISENUM") Then
        Dim demandedEntry As EnumerationField.Entry

        With builder
          .SymbolExpected("("c)
          .FieldExpected(Of EnumerationField)(table, enumField, False)
          .SymbolExpected(","c)
          .IdentifierExpected()

          ' The entry name is looked up in that field's own Entries, so ISENUM(state, Open)
          ' returns True only if state defines an entry named Open.
          demandedEntry = enumField.Entries(.FoundString)

          If demandedEntry Is Nothing Then
            ' The message names the expected entry by table and field, taking the table name from
            ' the field's Parent.
            .YieldExpectedError(String.Format("Enumeration value of {0}.{1}.", enumField.Parent.Name, enumField.Name))
          Else
            .NextSymbol()
            .SymbolExpected(")"c)

            expression = New ComparisonRowRestrictionExpression(
              New FieldTerm(enumField),
              ComparisonType.Equals,
              New EnumerationConstantTerm(demandedEntry)
            )

            Return True
          End If
        End With
      Else
        Return False
      End If
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      Return Check(builder, table, expression)
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      Return Check(builder, Nothing, expression)
    End Function
  End Class

End Namespace
