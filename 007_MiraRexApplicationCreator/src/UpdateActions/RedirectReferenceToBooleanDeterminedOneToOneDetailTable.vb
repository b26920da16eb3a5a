' Points an existing reference at a new one-to-one detail table of its master table instead of at
' the master itself. A new boolean field on the master marks which rows have a detail row. Master
' rows that are currently referenced get the flag set and a detail row whose ID equals the master
' row's ID. Existing reference values therefore stay valid when the field is replaced by one
' targeting the detail table.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

	Partial Public Class RedirectReferenceToBooleanDeterminedOneToOneDetailTable
		Inherits RecursiveUpdateActionBase

		''' <summary>
		''' The sub-action that creates the boolean field and detail table. The two public
		''' properties read their results from it.
		''' </summary>
		Private myMainSubAction As AddBooleanFieldAndOneToOneDetailTable

		Private Sub DoWork(ByVal referenceField As ReferenceField, ByVal newFieldName As String, ByVal newFieldFriendlyName As String, ByVal newTableName As String, ByVal newTableFriendlyName As String)

			If referenceField Is Nothing Then Throw New ArgumentNullException("referenceField")
			If String.IsNullOrEmpty(newFieldName) Then Throw New ArgumentNullException("newFieldName")
			If String.IsNullOrEmpty(newTableName) Then Throw New ArgumentNullException("newTableName")

			myMainSubAction = New AddBooleanFieldAndOneToOneDetailTable(referenceField.MasterTable, newFieldName, newFieldFriendlyName, newTableName, newTableFriendlyName)
			SubActions.Add(myMainSubAction)
			' Sets the flag to 1 on every master row referenced by at least one row of the
			' reference's table.
			SubActions.Add(New DirectSql(Application, String.Format("UPDATE {0} SET {1} = 1 WHERE EXISTS(SELECT * FROM {2} WHERE {2}.{3} = {0}.{4});", SqlScriptCreator.GetNativeTableName(referenceField.MasterTable), myMainSubAction.NewBooleanField.Name, SqlScriptCreator.GetNativeTableName(referenceField.Parent), referenceField.Name, "ID")))
			' The master ID is used both as the detail row's ID and as its reference back to the
			' master. Example: flagged master row 7 gets detail row 7 that points to 7.
			SubActions.Add(New DirectSql(Application, String.Format("INSERT INTO {0}({1}, {2}) SELECT {1}, {1} FROM {3} WHERE {4} = 1;", SqlScriptCreator.GetNativeTableName(myMainSubAction.NewDetailTable), "ID", myMainSubAction.NewDetailTable.FindReferenceField(referenceField.MasterTable).Name, SqlScriptCreator.GetNativeTableName(referenceField.MasterTable), myMainSubAction.NewBooleanField.Name)))
			' The replacement keeps the old field's name, nullability, reference type, cascade
			' setting, exploration style and friendly name, and changes only the target table.
			Dim replacingReference As New ReferenceField(referenceField.Name, referenceField.IsNullable, myMainSubAction.NewDetailTable, referenceField.Type, referenceField.CascadeDeletes, referenceField.ExplorationStyle)
			replacingReference.FriendlyName = referenceField.FriendlyName
			SubActions.DetermineUpdateStatements()
			SubActions.Add(New ReplaceField(referenceField, replacingReference))
		End Sub

		''' <summary>
		''' Fills {0} in the pattern. Example: "Has{0}" with name "Customer" gives "HasCustomer". A
		''' Nothing pattern gives Nothing, which DoWork rejects for the field and table names but
		''' accepts for the friendly names.
		''' </summary>
		Private Function FormatString(ByVal pattern As String, ByVal value As String) As String
			If pattern Is Nothing Then Return Nothing
			Return String.Format(pattern, value)
		End Function

		Public Sub New(ByVal referenceField As ReferenceField, ByVal fieldNamePattern As String, ByVal fieldFriendlyNamePattern As String, ByVal tableNamePattern As String, ByVal tableFriendlyNamePattern As String)

			MyBase.New(referenceField.Parent.Parent.Parent)
			DoWork(referenceField, FormatString(fieldNamePattern, referenceField.Name), FormatString(fieldFriendlyNamePattern, referenceField.FriendlyName), FormatString(tableNamePattern, referenceField.Name), FormatString(tableFriendlyNamePattern, referenceField.FriendlyName))
		End Sub

		Public ReadOnly Property NewBooleanField() As BooleanField
			Get
				Return myMainSubAction.NewBooleanField
			End Get
		End Property

		Public ReadOnly Property NewDetailTable() As Table
			Get
				Return myMainSubAction.NewDetailTable
			End Get
		End Property

	End Class

End Namespace
