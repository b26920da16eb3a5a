' An update action that appends one string column's content to another column of the same table,
' joined by a separator, as a single SQL Server UPDATE statement. The constructor checks the two
' fields and records the table, column names, separator and target length that the statement is
' built from.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Globalization
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions
	Public Class CombineStringFieldContents
		Inherits UpdateActionBase

#Region "Constructors"
		Public Sub New(ByVal fromField As StringField, ByVal separator As String, ByVal toField As StringField)
			MyBase.New(fromField.Parent.Parent.Parent)

			If fromField Is Nothing Then Throw New ArgumentNullException("fromField")
			If separator Is Nothing Then Throw New ArgumentNullException("separator")
			If toField Is Nothing Then Throw New ArgumentNullException("toField")

			If fromField Is toField Then Throw New ArgumentException("fromField and toField must not be the same.")
			If Not fromField.Parent Is toField.Parent Then Throw New ArgumentException("fromField and toField must belong to the same table.")

			_Table = fromField.Parent
			_FromField = fromField
			_FromFieldName = fromField.Name
			_Separator = separator
			_ToField = toField
			_ToFieldName = toField.Name
			_ToFieldMaxLength = toField.MaxLength
		End Sub
#End Region
#Region "Public Properties"
		Public ReadOnly Property Table As Table
		Public ReadOnly Property FromField As StringField
		Public ReadOnly Property FromFieldName As String
		Public ReadOnly Property Separator As String
		Public ReadOnly Property ToField As StringField
		Public ReadOnly Property ToFieldName As String
		Public ReadOnly Property ToFieldMaxLength As Integer
#End Region
#Region "Overrides"
		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			' Example: target 'Ab', separator ', ', source 'Cd' and length 5 give 'Ab, C'. A NULL
			' target makes target plus separator NULL, so COALESCE keeps only the source. Rows
			' with a NULL source are left alone.
			Return String.Format("UPDATE {0} SET {1} = SUBSTRING(COALESCE({1} + {2}, N'') + {3}, 1, {4}) WHERE {3} IS NOT NULL;", SqlScriptCreator.GetNativeTableName(Me.Table), ToFieldName, ToField.FormatValueForSqlServer(Separator), FromFieldName, ToFieldMaxLength.ToString(CultureInfo.InvariantCulture))
		End Function
#End Region
	End Class
End Namespace
