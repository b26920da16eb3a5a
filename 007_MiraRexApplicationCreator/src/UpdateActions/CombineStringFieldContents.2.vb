' Appends the contents of one string field to another field in the same table, joined by a
' separator and cut to the target field's maximum length. The constructor checks both fields and
' copies their names and the target's length. The single UPDATE statement is then built from those
' copies.
Imports System.Globalization
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions

	Partial Public Class CombineStringFieldContents
		Inherits UpdateActionBase

		Public Sub New(ByVal fromField As StringField, ByVal separator As String, ByVal toField As StringField)

			MyBase.New(fromField.Parent.Parent.Parent)
			If fromField Is Nothing Then Throw New ArgumentNullException("fromField")
			If separator Is Nothing Then Throw New ArgumentNullException("separator")
			If toField Is Nothing Then Throw New ArgumentNullException("toField")
			If fromField Is toField Then Throw New ArgumentException("fromField and toField must not be the same.")
			If fromField.Parent IsNot toField.Parent Then Throw New ArgumentException("fromField and toField must belong to the same table.")

			' The names and maximum length are copied here. The SQL uses these copies, not values
			' read from the fields later.
			_Table = fromField.Parent
			_FromField = fromField
			_FromFieldName = fromField.Name
			_Separator = separator
			_ToField = toField
			_ToFieldName = toField.Name
			_ToFieldMaxLength = toField.MaxLength
		End Sub

		Public ReadOnly Property Table() As Table
			Get
				Return _Table
			End Get
		End Property

		Public ReadOnly Property FromField() As StringField
			Get
				Return _FromField
			End Get
		End Property

		Public ReadOnly Property FromFieldName() As String
			Get
				Return _FromFieldName
			End Get
		End Property

		Public ReadOnly Property Separator() As String
			Get
				Return _Separator
			End Get
		End Property

		Public ReadOnly Property ToField() As StringField
			Get
				Return _ToField
			End Get
		End Property

		Public ReadOnly Property ToFieldName() As String
			Get
				Return _ToFieldName
			End Get
		End Property

		Public ReadOnly Property ToFieldMaxLength() As Int32
			Get
				Return _ToFieldMaxLength
			End Get
		End Property

		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			' The separator is added only when the target is not NULL. NULL plus separator is
			' NULL, so COALESCE yields an empty string. Example with maximum length 5: target
			' 'Ab', separator ', ', source 'Cd' gives 'Ab, Cd', which is cut to 'Ab, C'. A NULL
			' target gives just 'Cd'. Rows whose source is NULL are left unchanged.
			Return String.Format("UPDATE {0} SET {1} = SUBSTRING(COALESCE({1} + {2}, N'') + {3}, 1, {4}) WHERE {3} IS NOT NULL;", SqlScriptCreator.GetNativeTableName(Me.Table), ToFieldName, ToField.FormatValueForSqlServer(Separator), FromFieldName, ToFieldMaxLength.ToString(CultureInfo.InvariantCulture))
		End Function

	End Class

End Namespace
