' Parses EXISTS(Table [cond] field join Table field ...) into an ExistsRowRestriction. After the
' first table, each pass of the loop reads an optional bracketed condition and an optional GUID
' field. It then either finds a join type through JoinableBase.JoinTypeFound and reads the next
' table and its field, or it ends. Each step appends a Join through AddJoin and moves on to the
' newly joined table.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  Public Class ExistsRowRestrictionBuilder
    Implements IRowRestrictionExpressionBuilder

    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      Dim returnValue As Boolean

      Dim firstTable As Table = Nothing

      Dim currentPrecedingTable As Table
      Dim precedingTable As Table
      precedingTable = Nothing

      Dim joinField, precedingJoinField As GuidField

      With builder
        If .IdentifierFound("EXISTS") Then
          .SymbolExpected("("c)

          .TableExpected(firstTable)

          currentPrecedingTable = firstTable

          Dim existsRestriction As New ExistsRowRestriction(firstTable)

          Dim currentJoin As JoinableBase = existsRestriction

          Dim foundJoinType As JoinType

          Do
            If .SymbolFound("["c) Then
              ' The condition is stored on the current chain element and parsed against the table
              ' most recently joined, so it filters that table.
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

            ' The next step starts from the joined table, and this step's joined field is carried
            ' over as its join field.
            joinField = precedingJoinField
          Loop


          .SymbolExpected(")"c)

          expression = existsRestriction
          returnValue = True
        Else
          returnValue = False
        End If
      End With

      Return returnValue
    End Function
  End Class

End Namespace
