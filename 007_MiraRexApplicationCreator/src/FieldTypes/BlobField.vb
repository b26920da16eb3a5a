' Describes a binary column stored as VARBINARY(MAX). The field reports itself as not indexable,
' searchable or sortable and is not shown in search results. Values appear only as placeholder
' text, are written to SQL Server as hex literals, and a derived byte-length field is added.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Namespace FieldTypes


Public Class BlobField
	Inherits Field

	Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
		MyBase.New(name, isNullable)
	End Sub

	Public Overrides ReadOnly Property IsIndexable() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property VbTypeName() As String
		Get
			Return "Byte()"
		End Get
	End Property

	''' <summary>
	''' Gets the Byte() type object from the type of an empty array, which has no content.
	''' </summary>
	Public Overrides ReadOnly Property DataType() As System.Type
		Get
			Dim defaultV(-1) As Byte
			Return defaultV.GetType()
		End Get
	End Property

	Public Overrides ReadOnly Property SqlServerTypeName() As String
		Get
			Return "VARBINARY(MAX)"
		End Get
	End Property

	Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
		' A size of -1 makes the parameter VARBINARY(MAX), matching SqlServerTypeName.
		Return New SqlParameter(MyBase.Name, SqlDbType.VarBinary, -1)
	End Function

	Public Overrides ReadOnly Property IsSearchable() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property IsSortable() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides Function FormatValue( _
		ByVal transaction As System.Data.IDbTransaction, _
		ByVal ignoreArbitraryRestrictions As Boolean, _
		ByVal value As Object) As String
		' Content is never shown: only whether a value is present decides which placeholder text
		' is returned.
		If value Is Nothing OrElse Convert.IsDBNull(value) Then
			Return "(kein Inhalt)"
		Else
			Return "(Daten)"
		End If
	End Function

	Public Overrides Function FormatValueForSqlServerReportingServicesUrlParameter(ByVal value As Object) As String
		Throw New NotSupportedException
	End Function

	Public Overrides ReadOnly Property DisplayInSearchResults() As Boolean
		Get
			Return False
		End Get
	End Property

	Public Overrides Function FormatValueForVb(ByVal value As Object) As String
		Throw New InvalidOperationException
	End Function

	Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
		If value Is Nothing OrElse Convert.IsDBNull(value) Then
			Return "NULL"
		Else
			' Builds a hex binary literal with two uppercase digits per byte in the invariant
			' culture, so {1, 255} becomes 0x01FF and an empty array becomes just 0x. A value that
			' is not a Byte() fails the DirectCast.
			Dim result As New StringBuilder
			result.Append("0x")
			Dim b() As Byte = DirectCast(value, Byte())
			For Each bb As Byte In b
				result.Append(bb.ToString("X2", CultureInfo.InvariantCulture))
			Next bb
			Return result.ToString
		End If
	End Function

	Public Overrides Sub AutoCreateSupplementalFields( _
		ByVal args As AutoCreateSupplementalFieldsArgs)

		If args Is Nothing Then Throw New ArgumentNullException("args")
		' After the base supplements, adds a LongIntegerField with the suffix AutoDataLength,
		' computed by DATALENGTH on the column, so the stored size stays queryable even though the
		' blob itself is not.
		MyBase.AutoCreateSupplementalFields(args)
		' Create additional
		args.AddDefinition( _
			New LongIntegerField(Me.Name & "AutoDataLength", Me.IsNullable, 0, Long.MaxValue) _
			With {.FriendlyName = Me.FriendlyName & " - Speicherplatz in Bytes"}, _
			"DATALENGTH({0})", Me.Name)
	End Sub

	Public Overrides ReadOnly Property IsValueHumanReadable() As Boolean
		Get
			Return False
		End Get
	End Property
End Class

End Namespace
