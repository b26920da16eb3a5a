Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions
	''' <summary>
	''' Kopieren von Feld-Daten aus der Detail-Tabelle in die Master-Tabelle über die MasterReference.
	''' </summary>
	Public Class CopyFieldDataFromDetailToMaster
		Inherits MasterDetailDependentUpdateActionBase

		Private mySourceTable As Table
		Private mySourceTableName As String
		Private mySourceFieldName As String

		''' <summary>
		''' Constructor
		''' </summary>
		''' <param name="targetFieldInMasterTable">Field in der Master-Tabelle in die das Ergebnis eingetragen werden soll.</param>
		''' <param name="sourceFieldInDetailTable">Feld aus der Detail-Tabelle, dessen Daten eingetragen werden sollen.</param>
		Public Sub New(ByVal targetFieldInMasterTable As Field, ByVal sourceFieldInDetailTable As Field)
			MyBase.New(targetFieldInMasterTable, sourceFieldInDetailTable)

			' Source names are fixed at construction; master-side names are resolved again when
			' the SQL is generated.
			Me.mySourceTable = sourceFieldInDetailTable.Parent
			Me.mySourceTableName = SqlScriptCreator.GetNativeTableName(Me.mySourceTable)
			Me.mySourceFieldName = SqlScriptCreator.GetFieldName(Me.FieldInDetailTable, True, True)
		End Sub

		Protected Overrides Function GetSqlServerVersioningUpdateStatements() As String
			' Master key is joined to the detail reference. Master rows without details stay
			' unchanged. When several detail rows match one master row, SQL Server assigns the
			' value of an unspecified one of them.
			Return String.Format("UPDATE {0} SET {2} = {3} FROM {0} INNER JOIN {1} ON {4} = {5};",
					SqlScriptCreator.GetNativeTableName(Me.FieldInMasterTable.Parent),
					Me.mySourceTableName,
					SqlScriptCreator.GetFieldName(Me.FieldInMasterTable, True, True),
					Me.mySourceFieldName,
					SqlScriptCreator.GetFieldName(Me.FieldInMasterTable.Parent.PrimaryKeyField, True, True),
					SqlScriptCreator.GetFieldName(Me.mySourceTable.FindReferenceField(Me.FieldInMasterTable.Parent), True, True))
		End Function
	End Class
End Namespace
