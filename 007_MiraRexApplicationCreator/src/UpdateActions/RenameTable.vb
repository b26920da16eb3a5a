' Renames a table and every SQL Server object whose name is built from the table name. Each
' constructor calls Check, which computes all old constraint names while table.Name still holds
' the old name. Check queues view drops and sp_rename statements for foreign keys, defaults, the
' primary key, check constraints and row validator constraints, and then renames the table itself.
' Only after that does it change the model's name. It then queues RenameField for referencing
' fields whose name matched the old table name, and re-adds the detail views it removed.
Option Strict On
Option Explicit On

Imports System.Linq
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

	Public Class RenameTable
		Inherits RecursiveUpdateActionBase

		''' <summary>
		'''Prüft die Argumente und erstellt die Aktionen zum Umbenennen der Tabelle
		''' </summary>
		Private Sub Check(ByVal table As Table, ByVal newName As String, ByVal newFriendlyName As String, ByVal renameReferencingFieldsWithTableName As Boolean)
			If String.IsNullOrEmpty(newName) Then Throw New ArgumentNullException("newName")
			' Besides rejecting the old name, this blocks a rename whose sp_rename calls would map
			' each constraint onto its own name.
			If table.Name = newName Then Throw New ArgumentException("The table cannot be renamed to the same name.")

			' Every new name below is built from newIdentifier.Name rather than from newName
			' directly.
			Dim newIdentifier As New Identifier(newName)

			Me.SubActions.Add(New RemoveTableViews(table))

			'hold references
			Dim detailReferencesToRestore, referencingFieldsToRename As New List(Of ReferenceField)()
			For Each item As ReferenceField In table.FindDetailReferences(True, False)
				Me.SubActions.Add(New RemoveView(Me.Application, item.GetDetailViewName(), False, True))
				Dim parentTableName As String
				' For a self-reference the referencing table is also the renamed table, so its
				' part of the constraint name must use the new name too.
				If item.Parent Is table Then
					parentTableName = newIdentifier.Name
				Else
					parentTableName = item.Parent.Name
				End If
				'renaming Fremdschlüssel constraint
				Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename '{0}', '{1}', 'OBJECT';", SqlServer.SqlScriptCreator.GetReferenceConstraintName(item), SqlServer.SqlScriptCreator.GetReferenceConstraintName(parentTableName, item.Name, newIdentifier.Name))))
				' The detail view is taken out of the model now and recorded; it is added again
				' only after the model carries the new table name.
				If item.DetailView IsNot Nothing Then
					detailReferencesToRestore.Add(item)
					item.RemoveDetailView()
				End If
				' Referencing fields are queued for renaming only when the caller asks for it and
				' the field name equals the old table name.
				If renameReferencingFieldsWithTableName AndAlso item.Name = table.Name Then
					referencingFieldsToRename.Add(item)
				End If
			Next

			'rename own reference fields
			For Each tableField As Field In table.Fields
				Dim reference As ReferenceField = TryCast(tableField, ReferenceField)
				If reference IsNot Nothing Then
					Me.SubActions.Add(New RemoveView(Me.Application, reference.GetDetailViewName(), False, True))
					' A self-reference's constraint is already renamed by the detail-reference
					' loop, which handles the case where item.Parent Is table.
					If reference.MasterTable IsNot table Then
						'renaming Fremdschlüssel constraint
						Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename '{0}', '{1}', 'OBJECT';", SqlScriptCreator.GetReferenceConstraintName(reference), SqlScriptCreator.GetReferenceConstraintName(newIdentifier.Name, reference.Name, reference.MasterTable.Name))))
					End If
					If reference.DetailView IsNot Nothing Then
						detailReferencesToRestore.Add(reference)
						reference.RemoveDetailView()
					End If
				End If
			Next

			'rename constraints and keys
			Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename '{0}', '{1}', 'OBJECT';", SqlScriptCreator.GetDefaultConstraintName(table.PrimaryKeyField), SqlScriptCreator.GetDefaultConstraintName(newIdentifier.Name, "ID"))))
			' A default constraint name is made from the table name and the field name, for
			' example the primary key's default under the new name uses "ID".
			For Each defaultable As DefaultableField In table.Fields.OfType(Of DefaultableField)()
				If defaultable.HasDefault Then
					Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename '{0}', '{1}', 'OBJECT';", SqlScriptCreator.GetDefaultConstraintName(defaultable), SqlScriptCreator.GetDefaultConstraintName(newIdentifier.Name, defaultable.Name))))
				End If
			Next
			' Primary key constraints follow the PK_<table> pattern, so only the table part
			' changes.
			Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename 'PK_{0}', 'PK_{1}', 'OBJECT';", table.Name, newIdentifier.Name)))
			For Each checkedField As Field In table.Fields
				' The builder only checks whether a field has a check constraint, whose name must
				' then follow the table.
				Dim checkBuilder As New ConditionBuilder(ConditionBuilder.ConnectingOperator.ConnectWithAnd)
				checkedField.AddSqlServerCheckExpression(checkBuilder, SqlScriptCreator.GetFieldName(checkedField, False, False))
				If checkBuilder.HasCondition Then
					Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename '{0}', '{1}', 'OBJECT';", SqlScriptCreator.GetCheckConstraintName(checkedField), SqlScriptCreator.GetCheckConstraintName(newIdentifier.Name, checkedField.Name))))
				End If
			Next
			For Each validator As RowValidatorBase In table.RowValidators
				If validator.HasSqlServerCheckExpression Then
					' Row validator constraints are numbered per table, for example CK_Old_ROW_2
					' becomes CK_New_ROW_2 with the same number.
					Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename 'CK_{0}_ROW_{2}', 'CK_{1}_ROW_{2}', 'OBJECT';", table.Name, newIdentifier.Name, table.RowValidators.GetServerSideValidationNumber(validator))))
				End If
			Next

			'rename table
			Me.SubActions.Add(New DirectSql(Me.Application, String.Format("EXEC sp_rename '{0}', '{1}';", SqlScriptCreator.GetNativeTableName(table), newIdentifier.Name)))

			' The model is renamed only after every old name has been computed from table.Name.
			table.Name = newIdentifier.Name
			If Not String.IsNullOrEmpty(newFriendlyName) Then
				table.FriendlyName = newFriendlyName
			End If

			'rename referencing fields
			For Each referencingField As ReferenceField In referencingFieldsToRename
				' Each RenameField is created after the model rename, so the names it derives
				' already use the new table name.
				Me.SubActions.Add(New RenameField(referencingField, newIdentifier.Name))
			Next

			'Detail-Views wiederherstellen
			For Each detailReference As ReferenceField In detailReferencesToRestore
				' Detail views are rebuilt from the renamed model, so their names and joins
				' reflect the new table name.
				Call detailReference.AddDetailView()
			Next
			'update views
			table.ResetViews()
		End Sub

		''' <summary>
		''' The four constructors differ only in their defaults: newFriendlyName is Nothing and the
		''' referencing-field rename flag is False unless given.
		''' </summary>
		Public Sub New(ByVal table As Table, ByVal newName As String)
			MyBase.New(table.Parent.Parent)

			Me.Check(table, newName, Nothing, False)
		End Sub

		Public Sub New(ByVal table As Table, ByVal newName As String, ByVal renameReferencingFieldsWithTableName As Boolean)
			MyBase.New(table.Parent.Parent)

			Me.Check(table, newName, Nothing, renameReferencingFieldsWithTableName)
		End Sub

		Public Sub New(ByVal table As Table, ByVal newName As String, ByVal newFriendlyName As String)
			MyBase.New(table.Parent.Parent)

			Me.Check(table, newName, newFriendlyName, False)
		End Sub

		Public Sub New(ByVal table As Table, ByVal newName As String, ByVal newFriendlyName As String, ByVal renameReferencingFieldsWithTableName As Boolean)
			MyBase.New(table.Parent.Parent)

			Me.Check(table, newName, newFriendlyName, renameReferencingFieldsWithTableName)
		End Sub

	End Class
End Namespace
