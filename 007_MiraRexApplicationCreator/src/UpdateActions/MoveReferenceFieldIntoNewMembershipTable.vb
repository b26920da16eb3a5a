' Replaces a reference field by a new membership table that links each row of the field's table to
' the row it referenced. It queues four steps: add the table, optionally copy permissions, copy
' the existing links as rows, and remove the old field. Data is copied before the field is
' removed.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

	Partial Public Class MoveReferenceFieldIntoNewMembershipTable
		Inherits RecursiveUpdateActionBase

		Private myNewTable As TableTypes.MembershipTable

		Public Sub New(ByVal reference As ReferenceField, ByVal newTableName As String, ByVal cascadeDeletesFromParentTable As Boolean, ByVal copyPermissionsFromParentTable As Boolean)

			MyBase.New(reference.Parent.Parent.Parent)
			If String.IsNullOrEmpty(newTableName) Then Throw New ArgumentNullException("newTableName")

			' The link to the owning table uses the given cascade flag. The link to the referenced
			' table keeps the reference's own flag.
			myNewTable = New TableTypes.MembershipTable(newTableName, reference.Parent, cascadeDeletesFromParentTable, reference.MasterTable, reference.CascadeDeletes)
			SubActions.Add(New AddTable(Application, myNewTable))
			If copyPermissionsFromParentTable Then
				reference.Parent.EditView.Permissions.CopyPermissionsTo(myNewTable.AddEditView.Permissions, False)
			End If

			' Each row with a non-NULL reference yields one membership row holding its ID and the
			' referenced ID. Rows with NULL yield none.
			Dim createEntries As DirectSql = New DirectSql(Application, String.Format("INSERT INTO {0} ({1}, {2}) SELECT {3}, {4} FROM {5} WHERE {4} IS NOT NULL;", SqlScriptCreator.GetNativeTableName(myNewTable), myNewTable.ReferenceField1.Name, myNewTable.ReferenceField2.Name, "ID", reference.Name, SqlScriptCreator.GetNativeTableName(reference.Parent)))
			SubActions.Add(createEntries)

			SubActions.Add(New RemoveField(reference))
		End Sub

		Public ReadOnly Property NewTable() As TableTypes.MembershipTable
			Get
				Return myNewTable
			End Get
		End Property

	End Class

End Namespace
