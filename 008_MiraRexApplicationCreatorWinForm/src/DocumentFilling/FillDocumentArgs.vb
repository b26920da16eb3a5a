Imports MiraRex.Utilities.Collections
Imports System.Web

Namespace DocumentFilling

    ''' <summary>
    ''' Represents information about the current filling of a document.
    ''' </summary>
    Public Class FillDocumentArgs

        ''' <summary>
        ''' Initializes a new instance of the <see cref="FillDocumentArgs"/> class with the specified full path and placeholder name/value dictionary.
        ''' </summary>
        ''' <param name="fullPath">The full path spec of the document.</param>
        ''' <param name="values">The placeholder name/value dictionary.</param>
        Public Sub New(fullPath As String, values As PlaceholderNameValueDictionary)
            If String.IsNullOrEmpty(fullPath) Then Throw New ArgumentNullException("fullPath")
            ' An empty dictionary is rejected as well, so Values always holds at least one entry.
            If values Is Nothing OrElse values.Count = 0 Then Throw New ArgumentNullException("values")
            Me._FullPath = fullPath
            ' Keeps the caller's dictionary instance. Later changes made through either reference
            ' are seen by both.
            Me._Values = values
        End Sub

        ''' <summary>
        ''' Gets the full path spec of the document.
        ''' </summary>
        Public ReadOnly Property FullPath() As String

        ''' <summary>
        ''' Gets the placeholder name/value dictionary.
        ''' </summary>
        Public ReadOnly Property Values() As New PlaceholderNameValueDictionary

        ''' <summary>
        ''' Gets or sets wether the target <see cref="DocumentFiller">DocumentFiller</see> opened the target application.
        ''' </summary>
        Public Property DocumentWasOpenedInTargetApplication() As Boolean

        ''' <summary>
        ''' Gets the remarks added by the target <see cref="DocumentFiller">DocumentFiller</see>.
        ''' </summary>
        Public ReadOnly Property RemarksFromFiller() As New NonNullItemsCollection(Of String)

        ''' <summary>
        ''' Gets the <see cref="DiagnosticMessageCollection"/>.
        ''' </summary>
        Public ReadOnly Property DiagnosticMessages() As New DiagnosticMessageCollection

        ''' <summary>
        ''' Replaces all placeholders in <paramref name="textWithPlaceholders"/> with their <see cref="PlaceholderNameValue.FormattedValue">values</see> in <paramref name="values"/>. A placeholder is a string in a format like {PlaceholderName}. Characters like <![CDATA[ {\r\n\t;} ]]>, <![CDATA[ ';' ]]> result in no substitution.
        ''' </summary>
        ''' <param name="textWithPlaceholders">The text with placeholders.</param>
        ''' <param name="values">The <see cref="PlaceholderNameValueDictionary"/> with the <see cref="PlaceholderNameValue.FormattedValue">values</see> to replace.</param>
        ''' <param name="replaceNewlineWithParagraph">Specifies wether to replace vertical tab characters with <see cref="Environment.NewLine"/>.</param>
        ''' <param name="htmlEncode">Specifies wether to HTML-encode the substituted values.</param>
        ''' <param name="removeNonExistentPlaceholders">Specifies wether to remove or keep placeholders that are not found in <paramref name="values"/>.</param>
        ''' <returns>The text with the placeholders replaced.</returns>
        ''' <exception cref="ArgumentNullException"><paramref name="textWithPlaceholders"/> = Nothing.-or- <paramref name="values"/> = Nothing.</exception>
        ''' <remarks>
        ''' The <paramref name="removeNonExistentPlaceholders">placeholders that are not found in <paramref name="values"/></paramref> are
        ''' removed or kept from <paramref name="textWithPlaceholders"/> in the result, depending on <paramref name="removeNonExistentPlaceholders"/>.
        ''' </remarks>
        Public Overloads Shared Function ReplacePlaceholders(textWithPlaceholders As String, values As PlaceholderNameValueDictionary, replaceNewlineWithParagraph As Boolean, htmlEncode As Boolean, removeNonExistentPlaceholders As Boolean) As String
            If textWithPlaceholders Is Nothing Then Throw New ArgumentNullException("textWithPlaceholders")
            If values Is Nothing Then Throw New ArgumentNullException("values")
            ' Scans left to right. Every branch moves SearchStart forward or leaves the loop, so
            ' the loop ends.
            Dim SearchStart As Integer = 0
            Do While 0 <= SearchStart
                Dim PlaceholderStart As Integer = textWithPlaceholders.IndexOf("{"c, SearchStart)
                If 0 <= PlaceholderStart Then
                    Dim PlaceholderEnd As Integer = textWithPlaceholders.IndexOf("}"c, PlaceholderStart)
                    ' Covers both a missing closing brace, where IndexOf returns -1, and an empty
                    ' "{}". Only the "{" is skipped, so later braces are still examined.
                    If PlaceholderEnd <= PlaceholderStart + 1 Then
                        SearchStart = PlaceholderStart + 1
                    Else
                        ' Upper-cased to match the keys stored by
                        ' PlaceholderNameValueDictionary.Add.
                        Dim PlaceholderName As String = textWithPlaceholders.Substring(PlaceholderStart + 1, PlaceholderEnd - PlaceholderStart - 1).ToUpper
                        ' Text containing CR, LF, tab, vertical tab or ';' between braces is not
                        ' treated as a placeholder and is left untouched.
                        If Not PlaceholderName.Contains(Chr(13)) AndAlso Not PlaceholderName.Contains(Chr(10)) AndAlso Not PlaceholderName.Contains(Chr(9)) AndAlso Not PlaceholderName.Contains(Chr(11)) AndAlso PlaceholderName.Contains(";") = False Then
                            Dim PlaceholderText As String
                            Dim mustReplace As Boolean
                            If values.ContainsKey(PlaceholderName) Then
                                PlaceholderText = values.Item(PlaceholderName).FormattedValue
                                ' Vertical tabs are converted before HTML encoding, so the encoder
                                ' sees the resulting NewLine.
                                If replaceNewlineWithParagraph Then
                                    PlaceholderText = PlaceholderText.Replace(Chr(11), Environment.NewLine)
                                End If
                                If htmlEncode Then
                                    PlaceholderText = HttpUtility.HtmlEncode(PlaceholderText)
                                End If
                                mustReplace = True
                            Else
                                PlaceholderText = String.Empty
                                ' An unknown placeholder is removed when the flag is True and kept
                                ' verbatim otherwise.
                                mustReplace = removeNonExistentPlaceholders
                            End If
                            If mustReplace Then
                                ' For example, "Hi {NAME}!" with NAME = "Bob" has a start of 3 and
                                ' an end of 8, and becomes "Hi Bob!".
                                textWithPlaceholders = textWithPlaceholders.Substring(0, PlaceholderStart) & PlaceholderText & textWithPlaceholders.Substring(PlaceholderEnd + 1)
                                ' Resumes right after the inserted text, at 6 in the example.
                                ' Substituted values are therefore never searched for further
                                ' placeholders.
                                SearchStart = PlaceholderStart + PlaceholderText.Length
                            Else
                                ' The kept placeholder is skipped as a whole, so it is not
                                ' examined again.
                                SearchStart = PlaceholderEnd + 1
                            End If
                        Else
                            SearchStart = PlaceholderEnd + 1
                        End If
                    End If
                Else
                    Exit Do
                End If
            Loop
            Return textWithPlaceholders
        End Function

        ''' <summary>
        ''' Replaces all placeholders in <paramref name="textWithPlaceholders"/> with their <see cref="PlaceholderNameValue.FormattedValue">values</see> in <see cref="Values"/>. A placeholder is a string in a format like {PlaceholderName}. Characters like <![CDATA[ {\r\n\t;} ]]>, <![CDATA[ ';' ]]> result in no substitution.
        ''' </summary>
        ''' <param name="textWithPlaceholders">The text with placeholders.</param>
        ''' <param name="replaceNewlineWithParagraph">Specifies wether to replace vertical tab characters with <see cref="Environment.NewLine"/>.</param>
        ''' <param name="htmlEncode">Specifies wether to HTML-encode the substituted values.</param>
        ''' <param name="removeNonExistentPlaceholders">Specifies wether to remove or keep placeholders that are not found in <see cref="Values"/>.</param>
        ''' <returns>The text with the placeholders replaced.</returns>
        ''' <exception cref="ArgumentNullException"><paramref name="textWithPlaceholders"/> = Nothing.</exception>
        Public Overloads Function ReplacePlaceholders(textWithPlaceholders As String, replaceNewlineWithParagraph As Boolean, htmlEncode As Boolean, removeNonExistentPlaceholders As Boolean) As String
            ' Uses this instance's Values, which the constructor guarantees to be non-empty.
            Return FillDocumentArgs.ReplacePlaceholders(textWithPlaceholders, Me.Values, replaceNewlineWithParagraph, htmlEncode, removeNonExistentPlaceholders)
        End Function

    End Class

End Namespace
