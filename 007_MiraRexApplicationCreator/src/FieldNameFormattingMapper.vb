''' <summary>The FieldNameFormattingMapper class returns the formatted value for
''' a field with a field name given at runtime.</summary>
Public Class FieldNameFormattingMapper
#Region " Constructor "
    Public Sub New()
        'nothing to do.
    End Sub
#End Region

#Region " MapFields "
    ''' <summary>
    ''' Hashtable.Add throws when the name is already mapped, so each field name can be mapped only
    ''' once.
    ''' </summary>
    Public Sub AddMapping(ByVal fieldName As String, ByVal template As Field)
        If fieldName Is Nothing OrElse fieldName.Length = 0 Then Throw New ArgumentNullException("fieldName")
        If template Is Nothing Then Throw New ArgumentNullException("template")

        fieldNameTemplateHashTable.Add(fieldName, template)
    End Sub

    Public Sub AddMapping(ByVal template As Field)
        AddMapping(template.Name, template)
    End Sub

    ''' <summary>
    ''' The Hashtable indexer returns Nothing for an unknown name. Unmapped names therefore fall
    ''' back to value.ToString, or to an empty string when value is Nothing. Mapped names use the
    ''' template field's own formatting.
    ''' </summary>
    Public Function FormatValue(ByVal value As Object, ByVal fieldName As String) As String
        Dim TemplateField As Field = DirectCast(fieldNameTemplateHashTable(fieldName), Field)
        If TemplateField Is Nothing Then
            If value Is Nothing Then
                Return String.Empty
            Else
                Return value.ToString
            End If
        Else
            Return TemplateField.FormatValue(value)
        End If
    End Function

    Private fieldNameTemplateHashTable As New Hashtable
#End Region
End Class
