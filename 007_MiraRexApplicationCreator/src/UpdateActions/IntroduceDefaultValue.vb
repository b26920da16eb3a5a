' Adds a default value to a field that has none. The model is changed in the constructor, and an
' ALTER TABLE ... ADD CONSTRAINT statement for SQL Server is produced from it later.
Imports MiraRex.Utilities.TextHandling.Convenience
Imports SqlScriptCreator = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator
Imports Microsoft.VisualBasic

Namespace UpdateActions
  Public Class IntroduceDefaultValue
    Inherits UpdateActionBase

    Public Sub New(ByVal field As DefaultableField, ByVal newDefaultValue As Object)
      MyBase.New(field.Parent.Parent.Parent)

      ' This rejects a field that already has a default. It also rejects a null or DBNull value,
      ' because the statement below must format a concrete literal.
      If field.HasDefault Then Throw New InvalidOperationException("IntroduceDefaultValue can only be used for fields which do not have a default value already.")
      If newDefaultValue Is Nothing Then Throw New ArgumentNullException("newDefaultValue")
      If Convert.IsDBNull(newDefaultValue) Then Throw New ArgumentException("newDefaultValue must not be DBNull.", "newDefaultValue")

      myField = field
      myTable = field.Parent
      ' The new default lives only on the field. The statement built later reads it back from
      ' there rather than from a stored copy.
      Me.myField.UntypedDefaultValue = newDefaultValue
    End Sub

    Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
      Return String.Format("ALTER TABLE {0} ADD CONSTRAINT {1} DEFAULT({2}) FOR {3};", SqlScriptCreator.GetNativeTableName(Me.myTable), SqlScriptCreator.GetDefaultConstraintName(Me.myTable, Me.myField), Me.myField.FormatValueForSqlServer(Me.myField.UntypedDefaultValue), Me.myField.Name)
    End Function

    Private myField As DefaultableField
    Private myTable As Table

  End Class

End Namespace
