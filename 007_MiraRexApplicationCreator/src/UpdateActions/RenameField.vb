' Renames a field in the model and queues the matching SQL Server changes. The constructor first
' records every database name derived from the old field name: the check constraint, the indexes
' containing the field, the foreign key constraint and the detail view. Only after that does it
' rename the field in the model. RenameFieldInternal then builds the SQL from those recorded old
' names and the new names the model now produces. A default value is removed before the rename and
' introduced again afterwards, and a detail view is dropped and rebuilt with its permissions.
Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions
	''' <summary>
	''' Umbenennen eines Feldes
	''' </summary>
	Public Class RenameField
		Inherits RecursiveUpdateActionBase

		Private myField As Field
		Private myTable As Table
		Private myOldName As String
		''' <summary>
		''' This is an empty string when the field has no check expression and Nothing is never
		''' stored. RenameFieldInternal relies on that when it tests Length.
		''' </summary>
		Private myOldCheckConstraintName As String
		''' <summary>
		''' Stays Nothing for any field that is not a ReferenceField, which tells
		''' RenameFieldInternal to skip the foreign key rename.
		''' </summary>
		Private myOldForeignKeyConstraintName As String

		''' <summary>
		'''Liste der umzubenennenden Indizes
		''' </summary>
		Private myIndexesNameTranslations As New List(Of IndexNameTranslation)()

		''' <summary>
		''' Detailview, das neu erstellt werden muss
		''' </summary>
		Private myDetailViewNameToRemove As String

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="field">Umzubenennendes Feld</param>
		''' <param name="newName">Neuer Name des Feldes.</param>
		Public Sub New(ByVal field As Field, ByVal newName As String)
			MyBase.New(field.Parent.Parent.Parent)

			Me.myField = field
			Me.myTable = Me.myField.Parent
			Me.myOldName = field.Name

			'alter Wert der Checkbedingung
			Dim checkBuilder As New ConditionBuilder()
			' The expression is built only to learn whether a check constraint exists under the
			' old name; the expression text itself is discarded.
			Me.myField.AddSqlServerCheckExpression(checkBuilder, SqlScriptCreator.GetFieldName(Me.myField, False, True))
			If checkBuilder.HasCondition Then
				Me.myOldCheckConstraintName = SqlScriptCreator.GetCheckConstraintName(Me.myField)
			Else
				Me.myOldCheckConstraintName = String.Empty
			End If

			'Indizes als Liste erstellen
			For Each fieldIndex As Index In field.Parent.Indexes
				If fieldIndex.Contains(field) Then
					' Each index name is read here, before the rename, because the name may derive
					' from the field name.
					Me.myIndexesNameTranslations.Add(New IndexNameTranslation(fieldIndex, SqlScriptCreator.GetIndexName(fieldIndex)))
				End If
			Next

			'alten Namen der Fremdschlüssel-Constraint aufbewahren
			Dim reference As ReferenceField = TryCast(field, ReferenceField)
			Me.myDetailViewNameToRemove = Nothing
			If reference Is Nothing Then
				Me.myOldForeignKeyConstraintName = Nothing
			Else
				Me.myOldForeignKeyConstraintName = SqlScriptCreator.GetReferenceConstraintName(reference)
				If reference.DetailView IsNot Nothing Then
					Me.myDetailViewNameToRemove = reference.DetailView.Name
				End If
			End If

			'Prüfen, ob es einen Default-Wert gibt
			Dim defaultable As DefaultableField = TryCast(Me.myField, DefaultableField)
			Dim defaultValue As Object = Nothing
			If defaultable IsNot Nothing AndAlso defaultable.HasDefault Then
				defaultValue = defaultable.UntypedDefaultValue
				Me.SubActions.Add(New RemoveDefaultValue(defaultable))
			End If

			'FriendlyName überarbeiten
			If field.Name = field.FriendlyName Then
				' The friendly name follows the rename only while it still equals the technical
				' name; a customised friendly name is kept.
				field.FriendlyName = newName
			End If

			'das Feld umbenennen
			field.Name = newName
			field.Parent.ResetViews()

			For Each item As IndexNameTranslation In Me.myIndexesNameTranslations
				' After the rename each affected index goes back to its default name, now derived
				' from the new field name. IndexNameTranslation still holds the old name for the
				' SQL.
				item.Index.RevertToDefaultName()
			Next

			' This is queued after RemoveDefaultValue, so the default constraint is already gone
			' when the column is renamed.
			Me.SubActions.Add(New RenameField.RenameFieldInternal(Me.myTable, Me.myField, Me.myOldName, Me.myOldCheckConstraintName, Me.myOldForeignKeyConstraintName, Me.myIndexesNameTranslations))

			Me.SubActions.DetermineUpdateStatements()

			If defaultable IsNot Nothing AndAlso defaultValue IsNot Nothing Then
				Me.SubActions.Add(New IntroduceDefaultValue(defaultable, defaultValue))
			End If

			' The old view is dropped in the database by its recorded name. It is then replaced in
			' the model, and its permissions are copied onto the new detail view.
			If Not String.IsNullOrEmpty(Me.myDetailViewNameToRemove) Then
				Me.SubActions.Add(New RemoveView(Me.Application, Me.myDetailViewNameToRemove, False, True))
				Dim oldDetailView As View = reference.DetailView
				reference.RemoveDetailView()
				oldDetailView.Permissions.CopyPermissionsTo(reference.AddDetailView().Permissions, True)
			End If
		End Sub

		''' <summary>
		''' Pairs an index with the name it had before the rename. An empty old name is rejected
		''' because it is used in sp_rename.
		''' </summary>
		Private Class IndexNameTranslation

			Private myIndex As Index
			Private myOldName As String

			Public Sub New(ByVal index As Index, ByVal oldName As String)
				If index Is Nothing Then Throw New ArgumentNullException("index")
				If String.IsNullOrEmpty(oldName) Then Throw New ArgumentNullException("oldName")

				Me.myIndex = index
				Me.myOldName = oldName
			End Sub

			Public ReadOnly Property Index() As Index
				Get
					Return Me.myIndex
				End Get
			End Property

			Public ReadOnly Property OldName() As String
				Get
					Return Me.myOldName
				End Get
			End Property
		End Class

		''' <summary>
		''' Emits the SQL for the rename itself, using old names handed over by RenameField and new
		''' names taken from the already renamed model.
		''' </summary>
		Private Class RenameFieldInternal
			Inherits UpdateActionBase

			Private myOldName As String
			Private myOldCheckConstraintName As String
			Private myOldForeignKeyConstraintName As String
			Private myField As Field
			Private myTable As Table
			Private myIndexesNameTranslations As List(Of RenameField.IndexNameTranslation)

			Friend Sub New(ByVal table As Table, ByVal field As Field, ByVal oldName As String, ByVal oldCheckConstraintName As String, ByVal oldForeignKeyConstraintName As String,
						   ByVal indexesNameTranslactions As List(Of RenameField.IndexNameTranslation))
				MyBase.New(table.Parent.Parent)
				Me.myTable = table
				Me.myField = field
				Me.myOldName = oldName
				Me.myOldCheckConstraintName = oldCheckConstraintName
				Me.myOldForeignKeyConstraintName = oldForeignKeyConstraintName
				Me.myIndexesNameTranslations = indexesNameTranslactions
			End Sub

			Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
				Dim statementBuilder As New System.Text.StringBuilder()

				' The old check constraint is dropped before the column rename and recreated
				' afterwards under a name built from the new field name.
				If Me.myOldCheckConstraintName.Length > 0 Then
					statementBuilder.Append(String.Format("ALTER TABLE {0} DROP CONSTRAINT {1};", SqlScriptCreator.GetNativeTableName(Me.myTable), Me.myOldCheckConstraintName))
					statementBuilder.Append(Environment.NewLine)
				End If

				' The column rename is followed by a GO batch separator.
				statementBuilder.Append(String.Format("EXECUTE sp_rename '{0}.{1}', '{2}', 'COLUMN';{3}GO{3}", SqlScriptCreator.GetNativeTableName(Me.myTable), Me.myOldName, Me.myField.Name, Environment.NewLine))

				'ggf. neue Check-Constraint anlegen
				Dim checkBuilder As New ConditionBuilder()
				Me.myField.AddSqlServerCheckExpression(checkBuilder, SqlScriptCreator.GetFieldName(Me.myField, False, True))
				' WITH CHECK makes SQL Server validate the existing rows against the recreated
				' constraint.
				If checkBuilder.HasCondition Then
					statementBuilder.Append(Environment.NewLine)
					statementBuilder.Append("GO")
					statementBuilder.Append(Environment.NewLine)
					statementBuilder.Append(String.Format("ALTER TABLE {0} WITH CHECK ADD CONSTRAINT {1} CHECK ({2});", SqlScriptCreator.GetNativeTableName(Me.myTable), SqlScriptCreator.GetCheckConstraintName(Me.myTable, Me.myField), checkBuilder.ToString()))
				End If

				'ggf. Fremdschlüssel-Constraint umbenennen
				If Me.myOldForeignKeyConstraintName IsNot Nothing Then
					statementBuilder.Append(Environment.NewLine)
					' An old foreign key name is recorded only for a ReferenceField, so this
					' DirectCast matches the field's type.
					statementBuilder.Append(String.Format("EXEC sp_rename '{0}', '{1}', 'OBJECT';", Me.myOldForeignKeyConstraintName, SqlScriptCreator.GetReferenceConstraintName(DirectCast(Me.myField, ReferenceField))))
				End If

				'Evt. Indizes umbenennen
				For Each item As RenameField.IndexNameTranslation In Me.myIndexesNameTranslations
					statementBuilder.Append(Environment.NewLine)
					' The IF EXISTS guard renames an index only if one with the old name is
					' present on the table. The target name is Index.Name after
					' RevertToDefaultName.
					statementBuilder.Append(String.Format("IF EXISTS(SELECT * FROM sys.indexes WHERE object_id = OBJECT_ID('{0}', 'U') AND name = '{1}') EXEC sp_rename N'{0}.{1}', N'{2}', N'INDEX';", SqlScriptCreator.GetNativeTableName(Me.myTable), item.OldName, item.Index.Name))
				Next

				Return statementBuilder.ToString()
			End Function
		End Class
	End Class
End Namespace
