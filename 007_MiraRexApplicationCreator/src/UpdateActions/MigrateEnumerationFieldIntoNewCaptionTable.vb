' Replaces an enumeration field by a reference to a newly created caption table that holds one row
' per entry, captioned with the entry's friendly name. All work is queued as sub-actions in order,
' and most of them carry the given command timeout. The steps are: create the table and its rows
' with fresh GUIDs, add the reference field, and copy each old integer value over to the matching
' GUID. Then move indexes to the new field, drop redundant single-field indexes, match
' nullability, and finally remove the old field. The new table and reference are kept in fields
' and exposed through read-only properties.
Imports System.Globalization
Imports System.ComponentModel
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.TableTypes

Namespace UpdateActions

	Partial Public Class MigrateEnumerationFieldIntoNewCaptionTable
		Inherits RecursiveUpdateActionBase

		''' <summary>
		''' Validates the arguments and builds the whole sub-action sequence.
		''' </summary>
		Private Sub Check(ByVal field As EnumerationField, ByVal newTableName As String, ByVal newTableFriendlyName As String, ByVal captionFieldMaxLength As Integer, ByVal cascadeDeletes As Boolean, ByVal copyPermissions As Boolean, ByVal commandTimeoutSeconds As Integer)

			If field Is Nothing Then Throw New ArgumentNullException("field")
			If String.IsNullOrEmpty(newTableName) Then Throw New ArgumentNullException("newTableName")
			If captionFieldMaxLength < 1 Then Throw New ArgumentOutOfRangeException("captionFieldMaxLength")

			' Step 2: Check whether captionFieldMaxLength is large enough.
			Dim longestEntryFriendlyNameLength As Integer = 0
			For Each entry As EnumerationField.Entry In field.Entries
				If entry.FriendlyName.Length > longestEntryFriendlyNameLength Then longestEntryFriendlyNameLength = entry.FriendlyName.Length
			Next
			' Example: with friendly names "Open" and "Closed" the longest is 6, so a maximum
			' length of 5 is rejected.
			If captionFieldMaxLength < longestEntryFriendlyNameLength Then Throw New ArgumentOutOfRangeException("captionFieldMaxLength", "captionFieldMaxLength must be at least as long as the longest entry FriendlyName.")

			Me.CommandTimeoutSeconds = commandTimeoutSeconds

			' Step 3: Create the new table.
			myNewTable = New CaptionTable(newTableName)
			myNewTable.CaptionField.MaxLength = captionFieldMaxLength
			If Not String.IsNullOrEmpty(newTableFriendlyName) Then
				myNewTable.FriendlyName = newTableFriendlyName
			End If
			Dim addTable As New AddTable(field.Parent.Parent.Parent, myNewTable)
			SubActions.Add(addTable)

			If copyPermissions Then
				' Permissions are copied from the edit view of the field's table to the new
				' table's add/edit view.
				field.Parent.EditView.Permissions.CopyPermissionsTo(myNewTable.AddEditView.Permissions, False)
			End If

			' Step 4: Create a mapping between the entries and the new table's GUIDs.
			Dim entryIdByNewTableKey As New Dictionary(Of Integer, Guid)
			For Each entry As EnumerationField.Entry In field.Entries
				Dim newEntryGuid As Guid = Guid.NewGuid()
				entryIdByNewTableKey.Add(entry.Value, newEntryGuid)

				' The caption is the entry's friendly name, formatted as a SQL Server literal of
				' the caption field.
				Dim sql As String = String.Format(CultureInfo.InvariantCulture, "INSERT INTO {0}({1}, {2}) VALUES({3}, {4});", SqlScriptCreator.GetNativeTableName(myNewTable), "ID", myNewTable.CaptionField.Name, myNewTable.PrimaryKeyField.FormatValueForSqlServer(newEntryGuid), myNewTable.CaptionField.FormatValueForSqlServer(entry.FriendlyName))
				Dim sqlAction As New DirectSql(field.Parent.Parent.Parent, sql)
				SubActions.Add(sqlAction)
			Next

			' Step 5: Rename field if its name equals the new table name.
			If field.Name = newTableName Then
				SubActions.Add(New RenameField(field, field.Name & "TempRenamed"))
			End If

			' Step 6: Transform field into a reference field.
			myReplacingReference = New ReferenceField(myNewTable, True, ReferenceField.ReferenceType.OneToMany, cascadeDeletes)
			Dim addField As New AddField(field, myReplacingReference)
			addField.CommandTimeoutSeconds = commandTimeoutSeconds
			SubActions.Add(addField)

			' Step 7: Set references to ReferencedEntityId.
			For Each entry As EnumerationField.Entry In field.Entries
				' Example: an entry with value 2 mapped to GUID G gives "UPDATE T SET Ref = G
				' WHERE Old = 2". Rows whose old value is NULL or matches no entry keep a NULL
				' reference.
				Dim replaceReferencesInCommand As New DirectSql(field.Parent.Parent.Parent, String.Format(CultureInfo.InvariantCulture, "UPDATE {0} SET {1} = {2} WHERE {3} = {4};", SqlScriptCreator.GetNativeTableName(field.Parent), myReplacingReference.Name, myNewTable.PrimaryKeyField.FormatValueForSqlServer(entryIdByNewTableKey(entry.Value)), field.Name, entry.Value))
				replaceReferencesInCommand.CommandTimeoutSeconds = commandTimeoutSeconds
				SubActions.Add(replaceReferencesInCommand)
			Next

			' Step 8: References in Indices
			Dim replaceFieldInIndexes As New ReplaceFieldInIndexes(field, myReplacingReference)
			replaceFieldInIndexes.CommandTimeoutSeconds = commandTimeoutSeconds
			SubActions.Add(replaceFieldInIndexes)

			' Step 9: Remove superfluous single-field indexes
			Dim removeSuperfluousSingleFieldIndexes As New RemoveSuperfluousSingleFieldIndexes(field.Parent)
			removeSuperfluousSingleFieldIndexes.CommandTimeoutSeconds = commandTimeoutSeconds
			SubActions.Add(removeSuperfluousSingleFieldIndexes)

			' Step 10: Make the new reference non-nullable if the old field was.
			If Not field.IsNullable Then
				SubActions.Add(New ChangeFieldNullability(myReplacingReference, False))
			End If

			' Step 11: Remove old field.
			Dim removeField As New RemoveField(field)
			removeField.CommandTimeoutSeconds = commandTimeoutSeconds
			SubActions.Add(removeField)

		End Sub

		Public Sub New(ByVal field As EnumerationField, ByVal newTableName As String, ByVal newTableFriendlyName As String, ByVal captionFieldMaxLength As Integer, ByVal cascadeDeletes As Boolean, ByVal copyPermissions As Boolean, ByVal commandTimeoutSeconds As Integer)

			MyBase.New(field.Parent.Parent.Parent)

			Check(field, newTableName, newTableFriendlyName, captionFieldMaxLength, cascadeDeletes, copyPermissions, commandTimeoutSeconds)
		End Sub

		''' <summary>
		''' Set during construction. NewTable and NewCaptionField read it.
		''' </summary>
		Private myNewTable As CaptionTable
		Private myReplacingReference As ReferenceField

		Public ReadOnly Property NewTable() As CaptionTable
			Get
				Return myNewTable
			End Get
		End Property

		Public ReadOnly Property NewCaptionField() As StringField
			Get
				Return myNewTable.CaptionField
			End Get
		End Property

		Public ReadOnly Property ReplacingReference() As ReferenceField
			Get
				Return myReplacingReference
			End Get
		End Property

	End Class

End Namespace
