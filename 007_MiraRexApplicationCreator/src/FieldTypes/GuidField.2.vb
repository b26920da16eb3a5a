' Describes a GUID column for code and schema generation. It supplies the VB type name, the SQL
' Server UNIQUEIDENTIFIER type and parameter, and literal formatting for VB source and T-SQL. The
' empty GUID stands in for null throughout: generated code uses System.Guid.Empty as the null
' code, and ConvertToDatabaseRepresentation writes DBNull for both Nothing and Guid.Empty.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data
Imports MiraRex.Utilities

Namespace FieldTypes
	Public Class GuidField
		Inherits Field

		Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
			MyBase.New(name, isNullable)
		End Sub

		Public Overrides ReadOnly Property VbTypeName() As String
			Get
				Return "System.Guid"
			End Get
		End Property

		Public Overrides ReadOnly Property DataType() As System.Type
			Get
				Return Guid.Empty.GetType
			End Get
		End Property

		Public Overrides ReadOnly Property SqlServerTypeName() As String
			Get
				Return "UNIQUEIDENTIFIER"
			End Get
		End Property

		Public Overrides Function CreateSqlServerParameter() As SqlParameter
			Return New SqlParameter(Name, SqlDbType.UniqueIdentifier)
		End Function

		Public Overrides Function FormatValueForVb(ByVal value As Object) As String
			If value Is Nothing OrElse Convert.IsDBNull(value) Then
				Return String.Empty
			Else
				' The GUID text is wrapped in double quotes so that the generated VB sees a string
				' literal rather than a Guid expression.
				Return """" & CType(value, Guid).ToString & """"
			End If
		End Function

		Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
			If value Is Nothing OrElse Convert.IsDBNull(value) Then
				Return "NULL"
			Else
				Return "'" & CType(value, Guid).ToString & "'"
			End If
		End Function

		Protected Overrides ReadOnly Property DataGateNullValueCode() As String
			Get
				Return "System.Guid.Empty"
			End Get
		End Property

		Protected Overrides ReadOnly Property DataGateFieldStyle() As Field.DataGateFieldStyles
			Get
				' Adds four nullable-related flags to the inherited styles with Or, so that the
				' generated members use nullable Guid types and the null code in setters.
				Return MyBase.DataGateFieldStyle Or Field.DataGateFieldStyles.UseNullCodeInSetter Or Field.DataGateFieldStyles.TreatAsNullableInGetterForValueType Or Field.DataGateFieldStyles.UseNullableTypeAsPropertyType Or Field.DataGateFieldStyles.UseNullableTypeInSetterTypeParameter
			End Get
		End Property

    Public Overrides Function ConvertToDatabaseRepresentation(ByVal value As Object) As Object
      ' Any value other than Nothing must be a Guid, because Guid.CompareTo(Object) throws for
      ' other types. A value equal to Guid.Empty compares as 0 and is stored as DBNull.
      If value Is Nothing OrElse Guid.Empty.CompareTo(value) = 0 Then
        'null value and empty Guid mean the same.
        Return System.DBNull.Value
      Else
        Return value
      End If
    End Function
  End Class
End Namespace
