' Shared helpers for actions that drop or create a single field's check constraint. Both build an
' AND-joined condition from the field's check expression, using its plain column name. An empty
' condition means the field has no constraint, and the helper returns an empty string. Otherwise
' it returns one ALTER TABLE statement, named through SqlScriptCreator and ended with CRLF.
Imports MiraRex.Utilities

Namespace UpdateActions
  Public MustInherit Class CheckConstraintChangingActionBase

    Inherits UpdateActionBase

    Protected Sub New(ByVal application As ApplicationDescription)
      MyBase.New(application)
    End Sub

    ''' <summary>
    ''' The condition is built only to learn whether a constraint exists; its text is not part of
    ''' the DROP statement.
    ''' </summary>
    Protected Function GetRemoveCheckScript(ByVal field As Field) As String
      Dim condition As New ConditionBuilder( _
        ConditionBuilder.ConnectingOperator.ConnectWithAnd)
      field.AddSqlServerCheckExpression(condition, _
        SqlServer.SqlScriptCreator.GetFieldName(field, False, False))

      If condition.HasCondition Then
        Return String.Format( _
          "ALTER TABLE {0} DROP CONSTRAINT {1};{2}", _
          SqlServer.SqlScriptCreator.GetNativeTableName(field.Parent), _
          SqlServer.SqlScriptCreator.GetCheckConstraintName(field), vbCrLf)
      End If

      Return String.Empty
    End Function

    Protected Function GetCreateCheckScript(ByVal field As Field) As String
      Dim condition As New ConditionBuilder( _
        ConditionBuilder.ConnectingOperator.ConnectWithAnd)
      field.AddSqlServerCheckExpression(condition, _
        SqlServer.SqlScriptCreator.GetFieldName(field, False, False))

      If condition.HasCondition Then
        ' WITH CHECK makes SQL Server validate the rows already in the table against the new
        ' constraint when it is added.
        Return String.Format( _
          "ALTER TABLE {0} WITH CHECK ADD CONSTRAINT {1} CHECK ({2});{3}", _
          SqlServer.SqlScriptCreator.GetNativeTableName(field.Parent), _
          SqlServer.SqlScriptCreator.GetCheckConstraintName(field), _
          condition.ToString(), vbCrLf)
      End If

      Return String.Empty
    End Function

  End Class
End Namespace
