' Holds the inputs for building a SQL Server condition: a field source, a parameter table and a
' separate field source for that table, all fixed when the object is constructed.
Namespace SqlServer
	Public Class GetSqlServerConditionArgs
		Public Sub New(fieldSource As ISqlServerCondition.FieldSource, parameterTable As Table, fieldSourceForParameterTable As ISqlServerCondition.FieldSource)
			_FieldSource = fieldSource
			_ParameterTable = parameterTable
			Me.FieldSourceForParameterTable = fieldSourceForParameterTable
		End Sub

		Public ReadOnly Property FieldSource() As ISqlServerCondition.FieldSource

		Public ReadOnly Property ParameterTable() As Table

		Public ReadOnly FieldSourceForParameterTable As ISqlServerCondition.FieldSource
	End Class
End Namespace
