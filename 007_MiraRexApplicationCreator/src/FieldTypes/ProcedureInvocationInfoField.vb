' Stores a ProcedureInvocationInfo as XML text and converts between that text and the object.
' Deserialize and Serialize wrap XmlSerializer and bracket the object's own
' PrepareForSerialization and RecoverFromSerialization hooks. ConvertToPoor and ConvertToRich map
' Nothing and empty strings around those two methods. FormatValue shows only the procedure name,
' deserializing first when it is given text.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace FieldTypes

    ''' <summary>
    '''   This represents a <see cref="XmlField">field</see> that stores a <see
    '''   cref="ProcedureInvocationInfo" /> in the database as serialized XML.
    ''' </summary>
    ''' <remarks>
    '''   <para>
    '''     It does not support computations, aggregations or restrictions,
    '''     except fixed values. It is therefore not suitable for use in ad hoc
    '''     queries or as search field in data grids.
    '''   </para>
    ''' </remarks>
    '''
    Public Class ProcedureInvocationInfoField

      Inherits XmlField

      Implements IDataGateRichTyped(Of String, ProcedureInvocationInfo)


      ''' <exclude />
      '''
      Public Sub New(ByVal name As String, ByVal isNullable As Boolean)

        MyBase.New(name, isNullable)

      End Sub


      ''' <exclude />
      '''
      Public Function Deserialize(ByVal value As Object) As ProcedureInvocationInfo

        If value Is Nothing Then
          Throw New ArgumentNullException("value")
        End If

        ' DBNull yields a fresh empty info rather than Nothing, while ConvertToRich returns
        ' Nothing for empty text, so callers see different results for the two kinds of absent
        ' value.
        If value Is DBNull.Value Then

          Return New ProcedureInvocationInfo()

        Else

          Using reader As StringReader = New StringReader(CStr(value))
            Dim serializer As XmlSerializer = New XmlSerializer(GetType(ProcedureInvocationInfo))
            Dim info As ProcedureInvocationInfo = DirectCast(
                serializer.Deserialize(reader), ProcedureInvocationInfo)
            ' RecoverFromSerialization runs after reading as well as after writing, so a
            ' deserialized object ends in the same state as one that was just serialized.
            info.RecoverFromSerialization()
            Return info
          End Using

        End If

      End Function


      ''' <exclude />
      '''
      Public Function Serialize(ByVal value As ProcedureInvocationInfo) As String

        If value Is Nothing Then
          Throw New ArgumentNullException("value")
        End If

        Dim output As StringWriter = Nothing

        Try
          output = New StringWriter()

          Dim settings As XmlWriterSettings = New XmlWriterSettings()
          ' Dropping the declaration and the indentation keeps the stored text a compact XML
          ' fragment.
          settings.OmitXmlDeclaration = True
          settings.Indent = False

          Using writer As XmlWriter = XmlWriter.Create(output, settings)
            Try
              Dim serializer As XmlSerializer = New XmlSerializer(GetType(ProcedureInvocationInfo))
              ' The object is prepared just before writing and recovered right after, so the
              ' caller's instance is left usable once its XML has been produced.
              value.PrepareForSerialization()
              serializer.Serialize(writer, value)
              value.RecoverFromSerialization()
              Return output.GetStringBuilder().ToString()
            Finally
              ' Clearing output here means the outer Finally disposes the StringWriter only when a
              ' failure happens before this block is entered, for example in XmlWriter.Create.
              output = Nothing
            End Try
          End Using

        Finally
          If output IsNot Nothing Then
            output.Dispose()
            output = Nothing
          End If
        End Try

      End Function


      ''' <exclude />
      '''
      Public Overrides Function FormatValue(
            ByVal transaction As IDbTransaction,
            ByVal ignoreArbitraryRestrictions As Boolean,
            ByVal value As Object) As String

        If (value Is Nothing) OrElse (TypeOf value Is DBNull) Then
          Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, value)
        Else
          If TypeOf value Is String Then
            ' Empty text formats as empty without any attempt to parse it.
            If CStr(value).Length = 0 Then
              Return String.Empty
            Else
              Return Deserialize(value).ProcedureName
            End If
          Else
            ' Any non-string value is cast directly, so a type other than ProcedureInvocationInfo
            ' raises InvalidCastException.
            Return DirectCast(value, ProcedureInvocationInfo).ProcedureName
          End If
        End If

      End Function


      ''' <exclude />
      '''
      Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
        Get
          Return "MiraRex.ApplicationCreator.ProcedureInvocationInfo"
        End Get
      End Property


      ''' <exclude />
      Public Function ConvertToPoor(ByVal value As ProcedureInvocationInfo) As String Implements IDataGateRichTyped(Of String, ProcedureInvocationInfo).ConvertToPoor
        ' Nothing becomes an empty string, which ConvertToRich turns back into Nothing.
        If value Is Nothing Then
          Return String.Empty
        Else
          Return Serialize(value)
        End If
      End Function

      ''' <exclude />
      Public Function ConvertToRich(ByVal value As String) As ProcedureInvocationInfo Implements IDataGateRichTyped(Of String, ProcedureInvocationInfo).ConvertToRich
        If String.IsNullOrEmpty(value) Then
          Return Nothing
        Else
          Return Deserialize(value)
        End If
      End Function

    End Class

  End Namespace
