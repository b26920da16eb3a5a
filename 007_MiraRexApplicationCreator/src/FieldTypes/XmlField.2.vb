' Describes a column stored as the SQL Server XML type but handled as a String in generated Visual
' Basic code, with XmlDocument as the rich type. The field is marked not searchable, not sortable,
' not indexable and hidden from search results. It formats literals for SQL and VB, and converts
' between text and XmlDocument.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml

Imports MiraRex.ApplicationCreator.Tables
Imports MiraRex.Configuration

Namespace FieldTypes
    Partial Public Class XmlField
        Inherits DefaultableField
        Implements IDataGateRichTyped(Of String, XmlDocument)

        Public Sub New(name As String, isNullable As Boolean)
            MyBase.New(name, isNullable)
        End Sub

        ''' <summary>
        ''' SqlDbType.Xml makes the parameter match the XML column type instead of a character type.
        ''' </summary>
        Public Overrides Function CreateSqlServerParameter() As SqlParameter
            Return New SqlParameter(Name, SqlDbType.Xml)
        End Function

        Public Overrides ReadOnly Property DataType As Type
            Get
                Return String.Empty.GetType()
            End Get
        End Property

        Public Overrides ReadOnly Property SqlServerTypeName As String
            Get
                Return "XML"
            End Get
        End Property

        Public Overrides ReadOnly Property VbTypeName As String
            Get
                Return "String"
            End Get
        End Property

        Public Overrides ReadOnly Property IsSearchable As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property IsSortable As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayInSearchResults As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Single quotes are doubled inside an N'…' Unicode literal, so a'b becomes N'a''b'; only
        ''' Nothing maps to Nothing.
        ''' </summary>
        Public Overrides Function FormatValueForSqlServer(value As Object) As String
            If value Is Nothing Then
                Return Nothing
            Else
                Return "N'" & DirectCast(value, String).Replace("'", "''") & "'"
            End If
        End Function

        ''' <summary>
        ''' Double quotes are doubled for a VB string literal, so a"b becomes "a""b"; null and
        ''' DBNull give the empty literal "".
        ''' </summary>
        Public Overrides Function FormatValueForVb(value As Object) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return """"""
            Else
                Return """" & DirectCast(value, String).Replace("""", """""") & """"
            End If
        End Function

        Public Overrides ReadOnly Property IsIndexable As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Default Overrides ReadOnly Property DataGateRichTypeFullName(nullable As Boolean) As String
            Get
                Return "System.Xml.XmlDocument"
            End Get
        End Property

        ''' <summary>
        ''' Serializes through a StringWriter; a null document becomes an empty string, matching
        ''' ConvertToRich, which maps empty text back to Nothing.
        ''' </summary>
        Public Function ConvertToPoor(value As XmlDocument) As String Implements IDataGateRichTyped(Of String, XmlDocument).ConvertToPoor
            If value Is Nothing Then
                Return String.Empty
            Else
                Using writer As New StringWriter()
                    value.Save(writer)
                    Return writer.ToString()
                End Using
            End If
        End Function

        Public Function ConvertToRich(value As String) As XmlDocument Implements IDataGateRichTyped(Of String, XmlDocument).ConvertToRich
            If String.IsNullOrEmpty(value) Then
                Return Nothing
            Else
                Dim document As New XmlDocument()
                ' Clearing XmlResolver stops LoadXml from resolving external resources such as
                ' referenced DTDs; malformed text makes LoadXml throw XmlException.
                document.XmlResolver = Nothing
                document.LoadXml(value)
                Return document
            End If
        End Function

        ''' <summary>
        ''' The empty override means no supplemental fields are created for this field.
        ''' </summary>
        Public Overrides Sub AutoCreateSupplementalFields(args As AutoCreateSupplementalFieldsArgs)
        End Sub
    End Class
End Namespace
