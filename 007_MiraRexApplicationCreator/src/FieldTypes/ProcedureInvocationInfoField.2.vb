' Stores a ProcedureInvocationInfo object in an XML column by round-tripping it through
' XmlSerializer; generated data-access code sees the rich object while the column holds the
' serialized string. Serialize brackets serialization with PrepareForSerialization and
' RecoverFromSerialization, and Deserialize calls RecoverFromSerialization on the fresh object, so
' objects handed out are in their working state. FormatValue shows only the procedure name, taken
' from either a stored XML string or a live object.
Namespace FieldTypes
Public Class ProcedureInvocationInfoField
    Inherits XmlField
    Implements IDataGateRichTyped(Of String, ProcedureInvocationInfo)

    Public Sub New(ByVal name As String, ByVal isNullable As Boolean)
        MyBase.New(name, isNullable)
    End Sub

    Public Function Deserialize(ByVal value As Object) As ProcedureInvocationInfo
        ' Nothing throws, and DBNull yields a new empty object rather than Nothing. Any other
        ' value must be an XML string, or the DirectCast fails.
        If value Is Nothing Then Throw New ArgumentNullException("value")

        If value Is DBNull.Value Then
            Return New ProcedureInvocationInfo
        End If

        Using reader As IO.StringReader = New IO.StringReader(DirectCast(value, String))
            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(ProcedureInvocationInfo))
            Dim result As ProcedureInvocationInfo

            result = DirectCast(serializer.Deserialize(reader), ProcedureInvocationInfo)
            result.RecoverFromSerialization()
            Return result
        End Using
    End Function

    Public Function Serialize(ByVal value As ProcedureInvocationInfo) As String
        If value Is Nothing Then Throw New ArgumentNullException("value")

        Dim writer As IO.StringWriter = Nothing
        Try
            Dim xmlWriterSettings As Xml.XmlWriterSettings

            writer = New IO.StringWriter
            ' Omitting the XML declaration and indentation yields a single compact fragment, which
            ' is what gets stored and later fed back into Deserialize.
            xmlWriterSettings = New Xml.XmlWriterSettings
            xmlWriterSettings.OmitXmlDeclaration = True
            xmlWriterSettings.Indent = False
            Using xmlWriter As Xml.XmlWriter = Xml.XmlWriter.Create(writer, xmlWriterSettings)
                Try
                    Dim serializer As New Xml.Serialization.XmlSerializer(GetType(ProcedureInvocationInfo))

                    ' The object is prepared, serialized and then recovered, so after a successful
                    ' call it is back in its working state.
                    value.PrepareForSerialization()
                    serializer.Serialize(xmlWriter, value)
                    value.RecoverFromSerialization()
                    Return writer.GetStringBuilder.ToString
                Finally
                    writer = Nothing
                End Try
            End Using
        Finally
            If writer IsNot Nothing Then
                writer.Dispose()
                writer = Nothing
            End If
        End Try
    End Function

    Public Overrides Function FormatValue(ByVal transaction As System.Data.IDbTransaction, ByVal ignoreArbitraryRestrictions As Boolean, ByVal value As Object) As String
        ' Nothing and DBNull go to the base formatting, and an empty string shows as empty. A
        ' non-empty string is deserialized just to read ProcedureName, and any other value must
        ' already be a ProcedureInvocationInfo.
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return MyBase.FormatValue(transaction, ignoreArbitraryRestrictions, value)
        ElseIf TypeOf value Is String Then
            If DirectCast(value, String).Length = 0 Then
                Return String.Empty
            Else
                Return Deserialize(value).ProcedureName
            End If
        Else
            Return (DirectCast(value, ProcedureInvocationInfo)).ProcedureName
        End If
    End Function

    Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
        Get
            Return "MiraRex.ApplicationCreator.ProcedureInvocationInfo"
        End Get
    End Property

    ''' <summary>
    ''' Nothing maps to an empty string, and ConvertToRich maps an empty string or Nothing back to
    ''' Nothing, so absence round-trips without touching the serializer.
    ''' </summary>
    Public Function ConvertToPoor(ByVal value As ProcedureInvocationInfo) As String Implements IDataGateRichTyped(Of String, ProcedureInvocationInfo).ConvertToPoor
        If value Is Nothing Then
            Return String.Empty
        Else
            Return Serialize(value)
        End If
    End Function

    Public Function ConvertToRich(ByVal value As String) As ProcedureInvocationInfo Implements IDataGateRichTyped(Of String, ProcedureInvocationInfo).ConvertToRich
        If String.IsNullOrEmpty(value) Then
            Return Nothing
        Else
            Return Deserialize(value)
        End If
    End Function

End Class
End Namespace
