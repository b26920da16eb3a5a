Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

	''' <summary>
	''' Builds a SQL Server statement that copies a master-table field into a detail-table field. It
	''' joins the detail table's reference field to the master's primary key.
	''' </summary>
	Public Class CopyFieldDataFromMasterToDetail
		Inherits MasterDetailDependentUpdateActionBase

		''' <summary>
		''' The master-side table and names are resolved once here, from the source field's parent.
		''' The detail-side names are resolved each time the statement is generated.
		''' </summary>
		Private sourceTable As Table
		Private sourceTableName As String
		Private sourceFieldName As String

		Public Sub New(ByVal sourceFieldInMasterTable As Field, ByVal targetFieldInDetailTable As Field)
			MyBase.New(sourceFieldInMasterTable, targetFieldInDetailTable)
			Me.sourceTable = sourceFieldInMasterTable.Parent
			Me.sourceTableName = SqlScriptCreator.GetNativeTableName(Me.sourceTable)
			Me.sourceFieldName = SqlScriptCreator.GetFieldName(sourceFieldInMasterTable, True, True)
		End Sub

		''' <summary>
		''' Placeholders: {0} master table, {1} detail table, {2} master field, {3} detail target
		''' field, {4} master primary key, {5} detail field referencing the master.
		''' </summary>
		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			' Each detail row receives the value from the master row it references. Detail rows
			' with a NULL reference find no join partner and stay unchanged.
			Return String.Format("UPDATE {1} SET {3} = {2} FROM {1} INNER JOIN {0} ON {5} = {4};", Me.sourceTableName, SqlScriptCreator.GetNativeTableName(Me.FieldInDetailTable.Parent), Me.sourceFieldName, SqlScriptCreator.GetFieldName(Me.FieldInDetailTable, True, True), SqlScriptCreator.GetFieldName(Me.sourceTable.PrimaryKeyField, True, True), SqlScriptCreator.GetFieldName(Me.FieldInDetailTable.Parent.FindReferenceField(Me.sourceTable), True, True))
		End Function

	End Class

End Namespace
