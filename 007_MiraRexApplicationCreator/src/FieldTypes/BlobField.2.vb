' Describes a binary column stored as VARBINARY(MAX) and typed Byte() in generated VB code. It
' opts out of indexing, searching, sorting and search-result display. Values are rendered either
' as a placeholder for users or as a hex literal for SQL scripts. It also asks the
' supplemental-field machinery for a derived byte-length column.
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

    Public Overrides ReadOnly Property DataType() As System.Type
        Get
            ' The runtime type of an empty Byte array is the same System.Byte[] type that any
            ' stored value has.
            Return (New Byte() {}).GetType
        End Get
    End Property

    Public Overrides ReadOnly Property SqlServerTypeName() As String
        Get
            Return "VARBINARY(MAX)"
        End Get
    End Property

    ''' <summary>
    ''' A size of -1 is how SqlParameter expresses VARBINARY(MAX), matching SqlServerTypeName.
    ''' </summary>
    Public Overrides Function CreateSqlServerParameter() As System.Data.SqlClient.SqlParameter
        Return New System.Data.SqlClient.SqlParameter( _
        Me.Name, Data.SqlDbType.VarBinary, -1)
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

    ''' <summary>
    ''' Users never see the bytes themselves: Nothing or DBNull gives the no-content text and any
    ''' other value the data placeholder; transaction and ignoreArbitraryRestrictions are not
    ''' consulted.
    ''' </summary>
    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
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

    ''' <summary>
    ''' Builds a T-SQL binary literal with two uppercase hex digits per byte, so the bytes {10, 255}
    ''' become 0x0AFF. An empty array yields just 0x, and a value that is not Byte() fails in the
    ''' CType cast.
    ''' </summary>
    Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return "NULL"
        Else
            Dim barr() As Byte
            Dim i As Integer
            Dim result As New Text.StringBuilder

            result.Append("0x")
            barr = CType(value, Byte())
            For i = 0 To barr.Length - 1
                result.Append(barr(i).ToString("X2", System.Globalization.CultureInfo.InvariantCulture))
            Next
            Return result.ToString
        End If
    End Function

    Public Overrides Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
        If args Is Nothing Then Throw New ArgumentNullException("args")
        MyBase.AutoCreateSupplementalFields(args)

        ' Adds a derived LongIntegerField named Name plus AutoDataLength, filled by DATALENGTH
        ' over this column, ranging from 0 to Long.MaxValue and nullable exactly when this field
        ' is.
        args.AddDefinition(New LongIntegerField( _
        Me.Name & "AutoDataLength", Me.IsNullable, 0, Long.MaxValue) With {.FriendlyName = Me.FriendlyName & " - Speicherplatz in Bytes"}, _
        "DATALENGTH({0})", _
        Me.Name)
    End Sub
End Class
End Namespace
