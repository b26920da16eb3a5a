' Drops a field's default value. The DROP CONSTRAINT statement is built while the model still has
' the default, and only then is the default removed from the model.
Imports MiraRex.Utilities.TextHandling.Convenience
Imports SqlScriptCreator = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator

Namespace UpdateActions
  Public Class RemoveDefaultValue
    Inherits UpdateActionBase

    Public Sub New(ByVal field As DefaultableField)
      MyBase.New(field.Parent.Parent.Parent)

      If field Is Nothing Then Throw New ArgumentNullException("field")
      If Not field.HasDefault Then Throw New ArgumentException(String.Format("Field {0}.{1} has no default value to remove.", field.Parent.Name, field.Name), "field")

      ' The statement is built and stored now, before the field loses its default, and is returned
      ' unchanged later.
      mySqlStatement = String.Format("ALTER TABLE {0} DROP CONSTRAINT {1};", SqlScriptCreator.GetTableSource(field.Parent, SqlServer.ISqlServerCondition.FieldSource.NativeTable), SqlScriptCreator.GetDefaultConstraintName(field.Parent, field)) & vbCrLf

      field.RemoveDefaultValue()
    End Sub

    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      Return mySqlStatement
    End Function

    Private mySqlStatement As String

  End Class

End Namespace
