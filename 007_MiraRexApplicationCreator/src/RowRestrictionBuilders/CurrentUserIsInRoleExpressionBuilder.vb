' Parses ROLE(name) into a CurrentUserIsInRoleExpression by looking the name up in
' DefaultObjects.ApplicationDescription.Roles.
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions

Namespace RowRestrictionBuilders

  Public Class CurrentUserIsInRoleExpressionBuilder
    Implements IRowRestrictionExpressionBuilder


    Public Function ExpressionFound(builder As RowRestrictionBuilder, ByRef expression As IRowRestrictionExpression) As Boolean Implements IRowRestrictionExpressionBuilder.ExpressionFound
      With builder
        If .IdentifierFound("ROLE") Then
          Dim foundRole As Role

          .SymbolExpected("("c)
          .IdentifierExpected()
          ' The identifier's text is read through FoundString, and NextSymbol moves past it only
          ' after the role was found; an unknown name is reported through YieldError instead.
          foundRole = DefaultObjects.ApplicationDescription.Roles(.FoundString)

          If foundRole Is Nothing Then
            .YieldError(String.Format("Rolle '{0}' existiert nicht.", .FoundString))
          Else
            .NextSymbol()
            .SymbolExpected(")"c)

            expression = New CurrentUserIsInRoleExpression(foundRole)

            Return True
          End If
        End If

        Return False
      End With
    End Function
  End Class

End Namespace
