' Builds one SQL UPDATE that copies the values of one column into another column of the same
' table. The constructor checks the two fields and stores the native table name and both column
' names as plain strings. GetSqlServerVersioningUpdateStatements then formats the statement from
' those strings, so a later change to the field objects does not alter the emitted SQL.
Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions
	''' <summary>
	''' Kopieren von Feld-Daten zwischen zwei Datenfeldern innerhalb der gleichen Tabelle.
	''' </summary>
	Public Class CopyFieldData
		Inherits UpdateActionBase

		''' <summary>
		''' These hold names taken when the action is constructed, not the Field objects themselves.
		''' </summary>
		Private myNativeTableName As String
		Private mySourceFieldName As String
		Private myTargetFieldName As String

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="sourceField">Quellfeld.</param>
		''' <param name="targetField">Zielfeld.</param>
		Public Sub New(ByVal sourceField As Field, ByVal targetField As Field)
			MyBase.New(sourceField.Parent.Parent.Parent)

			If targetField Is Nothing Then Throw New ArgumentNullException("targetField")
			If targetField.Parent IsNot sourceField.Parent Then Throw New ArgumentException("sourceField and targetField must belong to the same table.")
			' The type check after this pairs each source kind with its matching target kind;
			' AndAlso binds tighter than OrElse, so each pair is tested on its own. A source of a
			' kind outside the five listed is not checked.
			If sourceField Is targetField Then Throw New ArgumentException("sourceField and targetField must be different.")
			'simple data type check
			If TypeOf (sourceField) Is StringField AndAlso TypeOf (targetField) IsNot StringField OrElse TypeOf (sourceField) Is NumericField AndAlso TypeOf (targetField) IsNot NumericField OrElse TypeOf (sourceField) Is MiraRex.ApplicationCreator.FieldTypes.DateTimeField AndAlso TypeOf (targetField) IsNot MiraRex.ApplicationCreator.FieldTypes.DateTimeField OrElse TypeOf (sourceField) Is GuidField AndAlso TypeOf (targetField) IsNot GuidField OrElse TypeOf (sourceField) Is BlobField AndAlso TypeOf (targetField) IsNot BlobField Then Throw New ArgumentException("sourceField and targetField must have a compatible data type.")

			Me.myNativeTableName = SqlScriptCreator.GetNativeTableName(sourceField.Parent)
			Me.mySourceFieldName = sourceField.Name
			Me.myTargetFieldName = targetField.Name
		End Sub

		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			' `<>` yields unknown when either side is NULL, so the two extra terms catch rows
			' where exactly one side is NULL. For example, source NULL and target 5 matches the
			' second term, so target becomes NULL. Rows that are already equal, or where both are
			' NULL, are left untouched.
			Return String.Format("UPDATE {0} SET {1} = {2} WHERE {1} <> {2} OR ({2} IS NULL AND {1} IS NOT NULL) OR ({1} IS NULL AND {2} IS NOT NULL);", Me.myNativeTableName, Me.myTargetFieldName, Me.mySourceFieldName)
		End Function
	End Class
End Namespace
