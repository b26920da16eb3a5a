' Changes whether deleting a referenced row cascades to the rows that reference it. The
' constructor sets the flag in the model and builds the SQL Server script: it drops the
' foreign-key constraint and re-creates it with the new delete rule. The script is stored and
' returned unchanged when the update statements are requested.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Namespace UpdateActions

	Partial Public Class ChangeReferenceCascadingDeletes
		Inherits UpdateActionBase

		''' <summary>
		''' Holds the drop and re-create statements, built once in the constructor.
		''' </summary>
		Private myStatement As String

		Public Sub New(ByVal field As ReferenceField, ByVal cascadeDeletes As Boolean)

			MyBase.New(field.Parent.Parent.Parent)

			If field Is Nothing Then Throw New ArgumentNullException("ref")
			' Rejecting a no-op change keeps the script from dropping and re-adding an identical
			' constraint.
			If field.CascadeDeletes = cascadeDeletes Then Throw New InvalidOperationException("You cannot change cascading deletes to the same value it already has.")

			' Drop the reference-constraint
			myStatement = String.Format("ALTER TABLE {0} DROP CONSTRAINT {1};", ApplicationCreator.SqlServer.SqlScriptCreator.GetNativeTableName(field.Parent), ApplicationCreator.SqlServer.SqlScriptCreator.GetReferenceConstraintName(field)) & Environment.NewLine

			' Change foreign key constraint
			field.CascadeDeletes = cascadeDeletes
			' The constraint name is computed again for the re-created constraint. It points at
			' the master table's ID column.
			myStatement &= String.Format("ALTER TABLE {0} WITH CHECK ADD CONSTRAINT {1} FOREIGN KEY({2}) REFERENCES {3} ({4})", ApplicationCreator.SqlServer.SqlScriptCreator.GetNativeTableName(field.Parent), ApplicationCreator.SqlServer.SqlScriptCreator.GetReferenceConstraintName(field), field.Name, ApplicationCreator.SqlServer.SqlScriptCreator.GetNativeTableName(field.MasterTable), "ID")

			If field.CascadeDeletes Then
				myStatement &= " ON DELETE CASCADE"
			Else
				myStatement &= " ON DELETE NO ACTION"
			End If
			myStatement &= ";"

		End Sub

		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			Return myStatement
		End Function

	End Class

End Namespace
