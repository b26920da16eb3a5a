''' <summary>
''' An <see cref="IRowDescriptionFormatter" /> which concatenates all described
''' fields separated with a <see cref="ConcatenatingRowDescriptionFormatter.Separator" />,
''' defaulting to <b>, </b>.
''' </summary>
Public Class ConcatenatingRowDescriptionFormatter
    Implements IRowDescriptionFormatter, IExcludePropertyFromDocumentation

#Region "Public Methods"

    ''' <summary>
    ''' The default separator.
    ''' </summary>
    Public Const DefaultSeparator As String = ", "

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets a <see cref="ConcatenatingRowDescriptionFormatter" /> which 
    ''' uses the <see cref="DefaultSeparator" />.
    ''' </summary>
    Public Shared ReadOnly Property DefaultFormatter() As New ConcatenatingRowDescriptionFormatter()

#End Region

#Region "Construction Methods"

    ''' <summary>
    ''' Creates a new instance which uses the <see cref="DefaultSeparator" />.
    ''' </summary>
    Public Sub New()
        ' Defaults to True. DefaultFormatter is one shared instance, so changing this property
        ' on it affects every user of it.
        Me.SuppressTrailingSeparators = True
        Me._Separator = DefaultSeparator
    End Sub

    ''' <summary>
    ''' Creates a new instance.
    ''' </summary>
    ''' <param name="separator">The <see cref="Separator" /> to use.</param>
    Public Sub New(ByVal separator As String)
        Me.SuppressTrailingSeparators = True

        ' An empty separator is accepted; only Nothing is rejected.
        If separator Is Nothing Then
            Throw New ArgumentNullException("separator")
        End If

        Me._Separator = separator
    End Sub

#End Region

#Region "IRowDescriptionFormatter Implementation"

    ''' <summary>
    ''' Called to format a row description. This implementation concatenates all
    ''' field's values separated with a <see cref="Separator" />.
    ''' </summary>
    Public Function FormatDescription(ByVal data As RowDescriptionData) As String Implements IRowDescriptionFormatter.FormatDescription
        Dim description As New Text.StringBuilder()
        ' Separators are deferred. One is counted for each non-skipped field once output has
        ' started, and the count is emitted only before a non-empty value, unless suppression
        ' is off.
        Dim trailingSeparatorCount As Integer
        For Each fieldData As RowDescriptionFieldData In data.FieldData
            If fieldData.IsSkipped = False Then
                ' Nothing is counted before the first non-empty value, so leading empty values
                ' vanish without separators in either mode. Skipped fields add no separator at
                ' all.
                If description.Length > 0 Then
                    trailingSeparatorCount += 1
                End If

                Dim formattedValue As String = fieldData.FormattedValue
                If trailingSeparatorCount > 0 Then
                    ' Example with ", ": the values A, empty, B, empty give "A, , B". The
                    ' inner empty keeps its slot and the trailing one is dropped. With
                    ' suppression off the result is "A, , B, ".
                    If formattedValue.Length > 0 OrElse SuppressTrailingSeparators = False Then
                        For index As Integer = 1 To trailingSeparatorCount
                            description.Append(Me.Separator)
                        Next
                        trailingSeparatorCount = 0
                    End If
                End If
                description.Append(formattedValue)
            End If
        Next
        If trailingSeparatorCount > 0 AndAlso SuppressTrailingSeparators = False Then
            For index As Integer = 1 To trailingSeparatorCount
                description.Append(Me.Separator)
            Next
        End If

        Return description.ToString()
    End Function

    ''' <summary>
    ''' Returns <b>False</b>.
    ''' </summary>
    Public Function ExcludeFullTypeNameFromDocumentation() As Boolean Implements IExcludePropertyFromDocumentation.ExcludeFullTypeNameFromDocumentation
        Return False
    End Function

    ''' <summary>
    ''' Returns <b>True</b> for <b>DefaultFormatter</b>.
    ''' </summary>
    Public Function ExcludePropertyFromDocumentation(ByVal propertyName As String) As Boolean Implements IExcludePropertyFromDocumentation.ExcludePropertyFromDocumentation
        ' Keeps the shared default instance out of the property documentation of each
        ' formatter.
        Return (propertyName = "DefaultFormatter")
    End Function

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Get the string to use when concatenating multiple non-skipped fields.
    ''' </summary>
    Public ReadOnly Property Separator() As String
        Get
            Return Me._Separator
        End Get
    End Property

    ''' <summary>
    ''' When set to <b>True</b> (<b>True</b> by default) prevents separators from
    ''' appearing in the formatted output after the last non-empty value.
    ''' </summary>
    ''' <remarks>
    ''' If this property is set to <b>False</b>, the formatted value could look
    ''' like <c>Mustermann, (12345), , </c> - when set to <b>True</b>, it would
    ''' instead look like <c>Mustermann, (12345)</c>.
    ''' </remarks>
    Public Property SuppressTrailingSeparators() As Boolean

#End Region

#Region "Private/Protected Fields"

    ''' <summary>
    ''' Holds the value of the <see cref="Separator" /> property.
    ''' </summary>
    Private ReadOnly _Separator As String
#End Region

End Class
