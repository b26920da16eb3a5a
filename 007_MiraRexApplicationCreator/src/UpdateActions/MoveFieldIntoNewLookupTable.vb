' Extracts a field's distinct values into a new lookup table and replaces the field with a
' reference to that table. Check builds the table model and then queues the sub-actions in order:
' create the table, fill it with the distinct non-null values, add the reference field, and point
' each row at its lookup row by matching values. After that it moves the indexes to the reference,
' drops redundant single-field indexes, optionally makes the reference NOT NULL, and removes the
' original field. Each step depends on the ones before it, so this order must be kept.
Imports MiraRex.Utilities.TextHandling.Convenience
Imports MiraRex.Utilities.Collections
Imports SqlScriptCreator = MiraRex.ApplicationCreator.SqlServer.SqlScriptCreator

Namespace UpdateActions
  Public Class MoveFieldIntoNewLookupTable
    Inherits RecursiveUpdateActionBase

#Region "Creation"

    Private Sub Check(ByVal field As Field, ByVal newTableName As String, ByVal newTableFriendlyName As String, ByVal manyRowsExpected As Boolean, ByVal newFieldName As String, ByVal newFieldFriendlyName As String, ByVal cascadeDeletes As Boolean, ByVal copyPermissions As Boolean, ByVal commandTimeoutSeconds As Integer)
      If field Is Nothing Then Throw New ArgumentNullException("field")
      If String.IsNullOrEmpty(newTableName) Then Throw New ArgumentNullException("newTableName")

      ' The timeout is stored first and copied onto each SQL-heavy sub-action queued below.
      Me.CommandTimeoutSeconds = commandTimeoutSeconds

      myNewTable = New Table(newTableName)
      myNewTable.ManyRowsExpected = manyRowsExpected
      If Not String.IsNullOrEmpty(newTableFriendlyName) Then myNewTable.FriendlyName = newTableFriendlyName
      myNewField = field.Clone(False)
      myNewField.Name = newFieldName
      ' When no friendly name is given, the field's technical name doubles as its friendly name.
      If String.IsNullOrEmpty(newFieldFriendlyName) Then
        myNewField.FriendlyName = newFieldName
      Else
        myNewField.FriendlyName = newFieldFriendlyName
      End If

      ' The copied field is added to the new table, gets an index and is marked as the field that
      ' describes its rows.
      myNewTable.Fields.Add(myNewField).CreateIndex(True, True).SetRowDescribing()
      SubActions.Add(New AddTable(field.Parent.Parent.Parent, myNewTable))
      If copyPermissions Then
        field.Parent.EditView.Permissions.CopyPermissionsTo(myNewTable.AddEditView().Permissions, False)
      End If

      ' For example, source values 'A', 'B', 'A', NULL produce two lookup rows, 'A' and 'B'. NULLs
      ' are skipped, so rows without a value later get no reference.
      SubActions.Add(New DirectSql(field.Parent.Parent.Parent, String.Format("INSERT INTO {0} ({1}) SELECT DISTINCT {2} FROM {3} WHERE {2} IS NOT NULL;", SqlScriptCreator.GetNativeTableName(myNewTable), SqlScriptCreator.GetFieldName(myNewField, False, True), SqlScriptCreator.GetFieldName(field, False, True), SqlScriptCreator.GetNativeTableName(field.Parent)))).CommandTimeoutSeconds = commandTimeoutSeconds
      ' A source field that carries the same name as the new table is renamed aside before the
      ' reference field is added.
      If field.Name = newTableName Then
        SubActions.Add(New RenameField(field, field.Name & "TempRenamed"))
      End If
      myReplacingReference = New FieldTypes.ReferenceField(myNewTable, True, FieldTypes.ReferenceField.ReferenceType.OneToMany, cascadeDeletes)
      SubActions.Add(New AddField(field, myReplacingReference)).CommandTimeoutSeconds = commandTimeoutSeconds
      ' Joins the source rows to the lookup rows on equal values and writes the lookup's primary
      ' key into the new reference. Rows whose value is NULL keep a NULL reference.
      SubActions.Add(New DirectSql(field.Parent.Parent.Parent, String.Format("UPDATE {0} SET {1} = {2} FROM {0} INNER JOIN {3} ON {4} = {5} WHERE {5} IS NOT NULL;", SqlScriptCreator.GetNativeTableName(field.Parent), SqlScriptCreator.GetFieldName(myReplacingReference, True, True), SqlScriptCreator.GetFieldName(myNewTable.PrimaryKeyField, True, True), SqlScriptCreator.GetNativeTableName(myNewTable), SqlScriptCreator.GetFieldName(myNewField, True, True), SqlScriptCreator.GetFieldName(field, True, True)))).CommandTimeoutSeconds = commandTimeoutSeconds

      'Copy existing index to new field
      SubActions.Add(New ReplaceFieldInIndexes(field, myReplacingReference)).CommandTimeoutSeconds = commandTimeoutSeconds
      SubActions.Add(New RemoveSuperfluousSingleFieldIndexes(field.Parent)).CommandTimeoutSeconds = commandTimeoutSeconds

      ' NOT NULL is applied only when the original field was non-nullable. In that case every row
      ' had a value, so the update above filled every reference.
      If Not field.IsNullable Then
        SubActions.Add(New ChangeFieldNullability(myReplacingReference, False))
      End If
      SubActions.Add(New RemoveField(field)).CommandTimeoutSeconds = commandTimeoutSeconds
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    Public Sub New(ByVal field As Field, ByVal newTableName As String, ByVal newTableFriendlyName As String, ByVal manyRowsExpected As Boolean, ByVal newFieldName As String, ByVal newFieldFriendlyName As String, ByVal cascadeDeletes As Boolean, ByVal copyPermissions As Boolean, ByVal commandTimeoutSeconds As Integer)
      MyBase.New(field.Parent.Parent.Parent)

      Check(field, newTableName, newTableFriendlyName, manyRowsExpected, newFieldName, newFieldFriendlyName, cascadeDeletes, copyPermissions, commandTimeoutSeconds)
    End Sub


#End Region

    Private myNewTable As Table
    Public ReadOnly Property NewTable As Table
      Get
        Return Me.myNewTable
      End Get
    End Property


    Private myNewField As Field
    Public ReadOnly Property NewField As Field
      Get
        Return Me.myNewField
      End Get
    End Property


    Private myReplacingReference As FieldTypes.ReferenceField
    Public ReadOnly Property ReplacingReference As FieldTypes.ReferenceField
      Get
        Return Me.myReplacingReference
      End Get
    End Property

  End Class

End Namespace
