' Describes a field stored in the SQL Server XML type but handled as String in generated VB code
' and as System.Xml.XmlDocument as a rich type. It reports itself as not searchable, sortable or
' indexable, and it is not shown in search results. Values are formatted as N'…' SQL literals and
' VB string literals, and ConvertToPoor and ConvertToRich serialize and parse the XmlDocument.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml

Namespace FieldTypes

Public Class XmlField
  Inherits DefaultableField
  Implements IDataGateRichTyped(Of String, XmlDocument)

  Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
    MyBase.New(name, isNullable)
  End Sub 'New


  Public Overrides Function CreateSqlServerParameter() As SqlParameter
    Return New SqlParameter(Name, SqlDbType.Xml)
  End Function 'CreateSqlServerParameter


  Public Overrides ReadOnly Property DataType As System.Type
    Get
      ' Values are carried as String, matching VbTypeName, even though the column type is XML.
      Return String.Empty.GetType()
    End Get
  End Property 'DataType


  Public Overrides ReadOnly Property SqlServerTypeName As String
    Get
      Return "XML"
    End Get
  End Property 'SqlServerTypeName


  Public Overrides ReadOnly Property VbTypeName As String
    Get
      Return "String"
    End Get
  End Property 'VbTypeName


  Public Overrides ReadOnly Property IsSearchable As Boolean
    Get
      Return False
    End Get
  End Property 'IsSearchable


  Public Overrides ReadOnly Property IsSortable As Boolean
    Get
      Return False
    End Get
  End Property 'IsSortable


  Public Overrides ReadOnly Property DisplayInSearchResults As Boolean
    Get
      Return False
    End Get
  End Property 'DisplayInSearchResults


  Public Overrides Function FormatValueForSqlServer(ByVal value As Object) As String
    If value Is Nothing _
    Then
      Return Nothing
    Else
      ' Single quotes are doubled inside the N'...' literal, so a'b becomes N'a''b'; Nothing gives
      ' Nothing.
      Return "N'" & DirectCast(value, String).Replace("'", "''") & "'"
    End If
  End Function 'FormatValueForSqlServer


  Public Overrides Function FormatValueForVb(ByVal value As Object) As String
    If value Is Nothing OrElse Convert.IsDBNull(value) _
    Then
      Return """"""
    Else
      ' Double quotes are doubled for a VB literal, so a"b becomes "a""b"; Nothing and DBNull give
      ' the empty literal.
      Return """" & DirectCast(value, String).Replace("""", """""") & """"
    End If
  End Function 'FormatValueForVb


  Public Overrides ReadOnly Property IsIndexable As Boolean
    Get
      Return False
    End Get
  End Property 'IsIndexable


  ''' <summary>
  '''   Discloses the System.Xml.XmlDocument type name of the rich type to the datagate designer and runtime.
  ''' </summary>
  ''' <value>The text "System.Xml.XmlDocument".</value>
  Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
    Get
      Return "System.Xml.XmlDocument"
    End Get
  End Property 'DataGateRichTypeFullName


  Public Function ConvertToPoor(ByVal value As XmlDocument) As String Implements IDataGateRichTyped(Of String, XmlDocument).ConvertToPoor
    If value Is Nothing _
    Then
      Return String.Empty
    Else
      Using sw As New StringWriter()
        ' Save writes the whole document into the StringWriter, whose text is returned; Nothing
        ' gives an empty string, which ConvertToRich maps back to Nothing.
        value.Save(sw)
        Return sw.ToString()
      End Using
    End If
  End Function 'ConvertToPoor


  Public Function ConvertToRich(ByVal value As String) As XmlDocument Implements IDataGateRichTyped(Of String, XmlDocument).ConvertToRich
    If String.IsNullOrEmpty(value) Then
      Return Nothing
    Else
      Dim docResult As New XmlDocument()
      ' With no resolver, external resources referenced by the document are not fetched while it
      ' loads.
      docResult.XmlResolver = Nothing
      ' LoadXml throws XmlException on text that is not well-formed XML.
      docResult.LoadXml(value)
      Return docResult
    End If
  End Function 'ConvertToRich


  ''' <summary>
  ''' The empty override means no supplemental fields are created for XML fields.
  ''' </summary>
  Public Overrides Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
    'do nothing
  End Sub 'AutoCreateSupplementalFields

End Class 'XmlField

End Namespace 'MiraRex.ApplicationCreator.FieldTypes
