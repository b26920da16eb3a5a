Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports System.Text
Imports System.Diagnostics.CodeAnalysis

Namespace UpdateActions
	''' <summary>
	''' Relocates a table in a table hierarchy. Suppose you develop a table A which empolys a detail table B and a header table C which lets developers
	''' choose from lists of As.
	''' Now suppose it becomes clear that the customer does not only want to choose As from a list of As, but rather create a header table C which empolys
	''' a list of As in the same way as they employ Bs. Assume you created table D, and a record in C references a record in D, and this record in D
	''' has several records in B. Obviously you want to relocate table D from the C-employed-D model to the usual D-employs-B model. This update action
	''' helps you performing this task.
	''' </summary>
	''' <remarks>
	''' The RelocateTableInTableHierarchy update action
	''' * copies the data into the table which will hold the detail table in the end
	''' * creates a matching reference in the detail table
	''' * copies the references from the header table to the detail table
	''' * drops the old reference
	''' </remarks>
	Partial Public Class RelocateTableInTableHierarchy
		Inherits RecursiveUpdateActionBase

		''' <summary>
		''' Queues sub actions in dependency order: copy rows, add the new reference, fill it,
		''' rebuild indexes, set nullability, drop the old reference.
		''' </summary>
		Private Sub Apply(ByVal insertedReference As ReferenceField, ByVal referenceToChange As ReferenceField,
			ByVal behaviour As InsertBehavior, ByVal commandTimeoutSeconds As Integer, ByVal presetValues As TableBoundFieldValuePairCollection)
			If insertedReference Is Nothing Then Throw New ArgumentNullException("insertedReference")
			If referenceToChange.Parent.Parent IsNot insertedReference.Parent.Parent _
				Then Throw New ArgumentException(String.Format("Tables {0} and {1} must belong to the same DatabaseDefinition.",
					referenceToChange.Parent.Name, insertedReference.Parent.Name))
			If referenceToChange.Parent Is insertedReference.Parent _
				Then Throw New ArgumentException("referenceInTableToMove must not belong to the same table as referenceInTableToMoveUnder.")
			If referenceToChange.MasterTable IsNot insertedReference.MasterTable _
				Then Throw New ArgumentException("referenceInTableToMove must have the same MasterTable as referenceInTableToMoveUnder.")
			If presetValues Is Nothing Then Throw New ArgumentNullException("presetValues")
			If presetValues.Table IsNot insertedReference.Parent _
				Then Throw New ArgumentException("presetValues must refer to insertedReference' parent table.")

			' Every entry is prefixed with ", " because both lists follow the fixed ID and
			' reference columns. Entries are appended to both lists in the same order, so each
			' value lands in its column.
			Dim insertTargetFieldList As New StringBuilder
			Dim selectFieldList As New StringBuilder

			For Each fvp As FieldValuePair In presetValues
				insertTargetFieldList.Append(", ")
				insertTargetFieldList.Append(fvp.Field.Name)
				selectFieldList.Append(", ")
				' DBNull becomes a literal NULL. Any other value needs a DefaultableField to
				' render a SQL Server literal, otherwise the action throws.
				If Convert.IsDBNull(fvp.Value) Then
					selectFieldList.Append("NULL")
				Else
					Dim fieldAsDefaultableField As DefaultableField = TryCast(fvp.Field, DefaultableField)
					If fieldAsDefaultableField IsNot Nothing Then
						selectFieldList.Append(fieldAsDefaultableField.FormatValueForSqlServer(fvp.Value))
					Else
						Throw New ArgumentNullException(String.Format("Field {0} cannot have a non-NULL preset value because it is not a " +
							"DefaultableField.", fvp.Field.Name))
					End If
				End If
			Next

			Select Case behaviour
				' Each new row takes the referenced master ID as its own ID, and DISTINCT
				' collapses detail rows sharing a master into one new row. Example: references 5,
				' 5, 7 give new rows with IDs 5 and 7.
				Case InsertBehavior.NoDuplicateElimination
					Me.SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent,
						String.Format("INSERT INTO {0}({1}, {2}{3}) SELECT DISTINCT {4}, {4}{5} FROM {6} WHERE {4} IS NOT NULL;",
										SqlScriptCreator.GetNativeTableName(insertedReference.Parent),
										"ID", insertedReference.Name, insertTargetFieldList.ToString,
										referenceToChange.Name, selectFieldList.ToString,
										SqlScriptCreator.GetNativeTableName(referenceToChange.Parent))))

				' One new row for each detail row with a non-NULL reference, taking that detail
				' row's ID. Example: detail rows 1, 2, 3 referencing 5, 5, 7 give new rows 1, 2, 3
				' referencing 5, 5, 7.
				Case InsertBehavior.OneRowForEachDetailRow
					Me.SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent,
						String.Format("INSERT INTO {0}({1}, {2}{3}) SELECT {4}, {5}{6} FROM {7} WHERE {5} IS NOT NULL;",
										SqlScriptCreator.GetNativeTableName(insertedReference.Parent),
										"ID", insertedReference.Name, insertTargetFieldList.ToString,
										"ID", referenceToChange.Name, selectFieldList.ToString,
										SqlScriptCreator.GetNativeTableName(referenceToChange.Parent))))
			End Select

			Dim temporarilyInsertedReference As ReferenceField
			temporarilyInsertedReference = New ReferenceField(insertedReference.Parent, True, referenceToChange.Type, referenceToChange.CascadeDeletes)
			Me.SubActions.Add(New AddField(referenceToChange, temporarilyInsertedReference))
			' These UPDATEs depend on the IDs chosen by the INSERT above, which lets the new
			' reference be copied from the old reference or from ID without a lookup.
			Select Case behaviour
				Case InsertBehavior.NoDuplicateElimination
					Me.SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent,
						String.Format("UPDATE {0} SET {1} = {2} WHERE {2} IS NOT NULL", SqlScriptCreator.GetNativeTableName(referenceToChange.Parent),
							temporarilyInsertedReference.Name, referenceToChange.Name)))
				Case InsertBehavior.OneRowForEachDetailRow
					Me.SubActions.Add(New DirectSql(insertedReference.Parent.Parent.Parent,
						String.Format("UPDATE {0} SET {1} = {2} WHERE {3} IS NOT NULL", SqlScriptCreator.GetNativeTableName(referenceToChange.Parent),
							temporarilyInsertedReference.Name, "ID", referenceToChange.Name)))
			End Select

			' Each index holding the old reference is rebuilt with the new reference in its place,
			' keeping field order, ordering and uniqueness. The loop ends only after a full pass
			' finds no index containing referenceToChange. This has to happen before the field is
			' removed, because SQL Server will not drop a column an index uses.
			Dim indexFound As Boolean
			Do
				indexFound = True
				For Each existingIndex As Index In referenceToChange.Parent.Indexes
					If existingIndex.Contains(referenceToChange) Then
						Dim newIndex As New Index(referenceToChange.Parent)
						For Each ixField As IndexField In existingIndex.Fields
							Dim fieldToUse As Field
							If ixField.Field Is referenceToChange Then
								fieldToUse = temporarilyInsertedReference
							Else
								fieldToUse = ixField.Field
							End If
							newIndex.Fields.Add(fieldToUse, ixField.Ordering)
						Next
						newIndex.Unique = existingIndex.Unique
						Me.SubActions.Add(New ReplaceIndex(existingIndex, newIndex, commandTimeoutSeconds, True))
						indexFound = False
						Exit For
					End If
				Next
			Loop Until indexFound
			' NOT NULL is applied only after the new column has been filled.
			If Not referenceToChange.IsNullable _
				Then Me.SubActions.Add(New ChangeFieldNullability(temporarilyInsertedReference, False))
			Me.SubActions.Add(New RemoveField(referenceToChange))

			temporarilyInsertedReference.Parent.ResetViews()
		End Sub

		Public Sub New(ByVal insertedReference As ReferenceField, ByVal referenceToChange As ReferenceField,
			ByVal behavior As InsertBehavior, ByVal commandTimeoutSeconds As Integer)
			MyBase.New(referenceToChange.Parent.Parent.Parent)

			' Without presets, an empty collection bound to the inserted table passes the table
			' check and adds no columns.
			Me.Apply(insertedReference, referenceToChange, behavior, commandTimeoutSeconds, New TableBoundFieldValuePairCollection(insertedReference.Parent))
		End Sub

		Public Sub New(ByVal insertedReference As ReferenceField, ByVal referenceToChange As ReferenceField,
			ByVal behavior As InsertBehavior, ByVal commandTimeoutSeconds As Integer, ByVal presetValues As TableBoundFieldValuePairCollection)
			MyBase.New(referenceToChange.Parent.Parent.Parent)

			Me.Apply(insertedReference, referenceToChange, behavior, commandTimeoutSeconds, presetValues)
		End Sub
	End Class
End Namespace
