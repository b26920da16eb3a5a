' Parses IN(...) into a FieldIsInSetRowRestriction, which tests a checked GUID field against
' values selected from a second table, optionally through a chain of joins and bracketed
' conditions. Parse is shared by both overloads. Without a table it reads 'Table field,' for the
' checked side. With a table, that table is the checked side, and a field followed by a comma is
' optional. The join loop that follows works like the one in ExistsRowRestrictionBuilder.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports MiraRex.ApplicationCreator.RowRestrictionBuilders

Namespace RowRestrictionBuilders

  Public Class FieldIsInSetRowRestrictionBuilder
    Implements IRowRestrictionExpressionBuilder, ITableDependentRowRestrictionExpressionBuilder


    Private Function Parse(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean
      Dim returnValue As Boolean
      Dim firstTable As Table = Nothing
      Dim secondTable As Table = Nothing
      Dim currentPrecedingTable As Table
      Dim precedingTable As Table
      Dim precedingField As GuidField = Nothing
      Dim currentField As GuidField = Nothing

      precedingTable = Nothing
      Dim joinField, precedingJoinField As GuidField

      With builder
        If .IdentifierFound("IN") Then
          .SymbolExpected("("c)

          ' In the free form the comma after the checked table and field is always expected; in
          ' the table-dependent form it is expected only when a field was found, so IN(T2 ...) is
          ' accepted there.
          If table Is Nothing Then
            .TableExpected(firstTable)

            .GuidFieldFound(firstTable, precedingField, True)
            .SymbolExpected(","c)
          Else
            firstTable = table
            If .GuidFieldFound(firstTable, precedingField, True) Then
              .SymbolExpected(","c)
            End If
          End If

          .TableExpected(secondTable)

          currentPrecedingTable = secondTable

          .GuidFieldFound(secondTable, currentField, True)

          ' The fields are passed to ResolveFields before the restriction is constructed, because
          ' its constructor throws on a Nothing field or on fields whose tables belong to
          ' different databases.
          JoinableBase.ResolveFields(firstTable, precedingField, secondTable, currentField)

          ' The selected field is the join field for the first step of the loop.
          joinField = currentField

          Dim inSetRestriction As New FieldIsInSetRowRestriction(precedingField, currentField)

          Dim currentJoin As JoinableBase = inSetRestriction

          Dim foundJoinType As JoinType

          Do
            If .SymbolFound("["c) Then
              .TableDependentExpressionExpected(currentPrecedingTable, currentJoin.Condition)
              .SymbolExpected("]"c)
            End If

            .GuidFieldFound(currentPrecedingTable, joinField, True)

            If Not JoinableBase.JoinTypeFound(builder, foundJoinType) Then
              Exit Do
            End If

            .TableExpected(precedingTable)

            .GuidFieldFound(precedingTable, precedingJoinField, True)

            JoinableBase.ResolveFields(currentPrecedingTable, joinField, precedingTable, precedingJoinField)

            currentJoin = currentJoin.AddJoin(joinField, precedingJoinField, foundJoinType)

            currentPrecedingTable = precedingTable

            joinField = precedingJoinField
          Loop

          .SymbolExpected(")"c)

          expression = inSetRestriction
          returnValue = True
        Else
          returnValue = False
        End If
      End With

      Return returnValue
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      Return Parse(builder, Nothing, expression)
    End Function

    Public Function ExpressionFound(builder As RowRestrictionBuilder, table As Table, ByRef expression As IRowRestrictionExpression) As Boolean Implements ITableDependentRowRestrictionExpressionBuilder.ExpressionFound
      Return Parse(builder, table, expression)
    End Function
  End Class

End Namespace
