' Describes a text field holding templates with {identifier} placeholders, where the allowed
' identifiers are fixed by the constructor. GetValueErrorMessage rejects stored values that
' contain an unclosed brace or an unknown placeholder. FillTemplates first validates the value
' keys and the template, then replaces each {key}; the strict variants throw if a placeholder is
' left unfilled, whereas the tolerant one leaves it in the text. One strict overload first
' replaces null or empty values with a default.
Namespace FieldTypes
    Public Class TemplateStringField
        Inherits StringField

        Private myValidTemplateIdentifiers As New TemplateIdentifierCollection(True)

        ''' <summary>
        ''' Walks each { and takes the text up to the next } as the identifier, e.g. in "Hello
        ''' {Name}" positions 7 to 10 give Name. An unclosed brace or an identifier the collection
        ''' does not know throws. Text between the braces is taken as is, so "{a{b}" yields the
        ''' identifier a{b.
        ''' </summary>
        Private Sub CheckForValidTemplateIdentifiers(ByVal template As String)
            Dim posStart As Integer = template.IndexOf("{")

            While posStart <> -1
                posStart += 1
                Dim posEnd As Integer = template.IndexOf("}", posStart)
                If posEnd = -1 Then
                    Throw New TemplateStringFieldException("Missing } for { in template")
                End If
                Dim currentIdentifierName As String = template.Substring(posStart, posEnd - posStart).ToString()

                If myValidTemplateIdentifiers(currentIdentifierName) Is Nothing Then
                    Throw New TemplateStringFieldException("Item " & currentIdentifierName & " is no valid template identifier")
                End If

                posStart = template.IndexOf("{", posStart)
            End While
        End Sub

        ''' <summary>
        ''' Copies the values, substituting defaultValue for each null or empty entry, so the strict
        ''' overload that uses it never reaches the "has no value" error.
        ''' </summary>
        Private Function GetValueDefault(ByVal values As TemplateValueCollection, _
              ByVal defaultValue As String) As TemplateValueCollection
            GetValueDefault = New TemplateValueCollection

            For Each entry As KeyValuePair(Of String, String) In values

                If String.IsNullOrEmpty(entry.Value) Then
                    GetValueDefault.Add(entry.Key, defaultValue)
                Else
                    GetValueDefault.Add(entry.Key, entry.Value)
                End If
            Next
        End Function

        Private Function FillTemplates(ByVal template As String, ByVal values As TemplateValueCollection, _
              ByVal ignoreMissingValues As Boolean) As String
            If template Is Nothing Then
                Throw New ArgumentNullException("template")
            End If
            If values Is Nothing Then
                Throw New ArgumentNullException("values")
            End If

            ' Every supplied key must be a known identifier and carry a non-null value; keys that
            ' do not occur in the template are allowed.
            For Each entry As KeyValuePair(Of String, String) In values
                If myValidTemplateIdentifiers(entry.Key) Is Nothing Then
                    Throw New TemplateStringFieldException("Item " & entry.Key & " is no valid template identifier")
                End If

                If entry.Value Is Nothing Then
                    Throw New TemplateStringFieldException("Item " & entry.Key & " has no value")
                End If
            Next

            CheckForValidTemplateIdentifiers(template)

            FillTemplates = template
            For Each entry As KeyValuePair(Of String, String) In values
                FillTemplates = FillTemplates.Replace("{" & entry.Key & "}", entry.Value)
            Next

            ' Any { left at this point belongs to a known identifier with no entry in values,
            ' since unknown ones were rejected above; a substituted value that itself contains {
            ' is counted too. Strict mode throws, while tolerant mode returns the partly filled
            ' text.
            If FillTemplates.IndexOf("{") <> -1 OrElse _
                  FillTemplates.IndexOf("{") <> -1 Then

                If Not ignoreMissingValues Then _
                    Throw New TemplateStringFieldException("Not a value for each keys in template")
            End If
        End Function

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, _
                       ByVal minLength As Integer, ByVal maxLength As Integer, _
                       ByVal ParamArray validTemplateIdentifiers() As String)
            MyBase.New(name, isNullable, minLength, maxLength)

            For Each validTemplateIdentifier As String In validTemplateIdentifiers
                myValidTemplateIdentifiers.Add(New TemplateIdentifier(validTemplateIdentifier))
            Next
        End Sub

        Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
            Dim messageBase As String = MyBase.GetValueErrorMessage(value)
            If messageBase.Length = 0 AndAlso Not Convert.IsDBNull(value) Then
                Dim check As String = CStr(value)
                Dim startPos As Integer = 0
                Dim closePos As Integer
                Dim templateName As String
                Do
                    ' Scans placeholders left to right, resuming after each closing brace; the
                    ' first unclosed { or unknown name ends the scan with a message.
                    startPos = check.IndexOf("{", startPos)
                    If startPos < 0 Then
                        Exit Do
                    End If
                    closePos = check.IndexOf("}", startPos)
                    If closePos < 0 Then
                        Return "Zu jedem { muss auch ein } angegeben werden."
                    End If
                    templateName = check.Substring(startPos + 1, closePos - startPos - 1)
                    ' The message lists every allowed name: with Name and Date allowed and {Foo}
                    ' given, it reads "...Platzhalter 'Foo' angegeben. Es sind aber nur folgende
                    ' Platzhalter möglich: Name, Date.". With no identifiers defined, only the
                    ' "keine Platzhalter" sentence is returned, without the given name.
                    If Not myValidTemplateIdentifiers.Contains(templateName) Then
                        Dim errorMessage As New Text.StringBuilder()
                        Dim found As Boolean = False
                        For Each identifier As TemplateIdentifier In myValidTemplateIdentifiers
                            If errorMessage.Length = 0 Then
                                errorMessage.Append("Sie haben den Platzhalter '")
                                errorMessage.Append(templateName)
                                errorMessage.Append("' angegeben. Es sind aber nur folgende Platzhalter möglich: ")
                            Else
                                errorMessage.Append(", ")
                            End If
                            errorMessage.Append(identifier.Name)
                            found = True
                        Next
                        If Not found Then _
                            errorMessage.Append("Für dieses Feld wurden keine Platzhalter definiert")
                        errorMessage.Append("."c)
                        Return errorMessage.ToString()
                    End If
                    startPos = closePos + 1
                Loop
            End If
            Return messageBase
        End Function

        Public ReadOnly Property ValidTemplateIdentifiers() As TemplateIdentifierCollection
            Get
                Return myValidTemplateIdentifiers
            End Get
        End Property

        Public Function FillTemplatesStrict(ByVal template As String, ByVal values As TemplateValueCollection) As String
            Return FillTemplates(template, values, False)
        End Function

        Public Function FillTemplatesStrict(ByVal template As String, ByVal values As TemplateValueCollection, ByVal defaultValue As String) As String
            If defaultValue Is Nothing Then
                Throw New ArgumentNullException("defaultValue")
            End If
            Dim myValues As TemplateValueCollection = GetValueDefault(values, defaultValue)
            Return FillTemplates(template, myValues, False)
        End Function

        Public Function FillTemplatesTolerant(ByVal template As String, _
              ByVal values As TemplateValueCollection) As String
            Return FillTemplates(template, values, True)
        End Function
    End Class
End Namespace
