' Derives a short text from a name-like string value and stores it in a second string field
' whenever the rule runs. GetAlpha takes the text after the first '#' up to the next '#', tab or
' line break. It appends the text before that '#' on the same line, drops every space-separated
' word that ends in a period, and cuts the result to a maximum length. Action feeds GetAlpha the
' watched field's value and the target field's MaxLength, then stores the result in AlphaField.
Imports MiraRex.ApplicationCreator.FieldTypes
Namespace FieldBasedBusinessRuleTypes
Partial Public Class AlphaGenerator
    Inherits FieldBasedBusinessRuleBase

    Public Sub New(ByVal nameField As StringField, ByVal alphaField As StringField)
        MyBase.New(nameField, alphaField)
        _AlphaField = alphaField
    End Sub

    Private _AlphaField As StringField
    Public ReadOnly Property AlphaField() As StringField
        Get
            Return _AlphaField
        End Get
    End Property

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
        Dim alpha As String = GetAlpha(Me(args.Row, WatchedField), AlphaField.MaxLength)
        ' An empty result leaves the target's current value untouched instead of clearing it.
        If alpha.Length > 0 Then Me(args.Row, AlphaField) = alpha
    End Sub

    Public Shared Function GetAlpha(ByVal nameValue As Object, ByVal maxLength As Integer) As String
        If maxLength < 0 Then Throw New ArgumentOutOfRangeException("maxLength")
        If nameValue Is Nothing OrElse Convert.IsDBNull(nameValue) Then Return String.Empty
        Dim theName As String = nameValue.ToString
        Dim result As String
        Dim startIndex As Integer = theName.IndexOf("#"c)
        ' Without a '#', extraction starts at the beginning of the text and stops at the first tab
        ' or line break.
        If startIndex < 0 Then startIndex = 0 Else startIndex += 1
        Dim endIndex As Integer = theName.IndexOfAny(New Char() {"#"c, ControlChars.Cr, ControlChars.Lf, ControlChars.Tab, ControlChars.VerticalTab}, startIndex)
        If endIndex < 0 Then
            result = theName.Substring(startIndex)
        Else
            result = theName.Substring(startIndex, endIndex - startIndex)
        End If
        ' Worked example: "Mr. Smith#Jo" gives startIndex 10 and result "Jo". The prefix "Mr.
        ' Smith" is appended to give "Jo Mr. Smith", and the word filter below reduces it to "Jo
        ' Smith". A '#' at index 0 gives startIndex 1, so nothing precedes it and this step is
        ' skipped.
        If startIndex > 1 Then
            Dim lineStartIndex As Integer = theName.LastIndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf, ControlChars.Tab, ControlChars.VerticalTab}, startIndex - 1)
            If lineStartIndex < 0 Then lineStartIndex = 0 Else lineStartIndex += 1
            result = (result & " " & theName.Substring(lineStartIndex, startIndex - 1 - lineStartIndex).Trim).Trim
        End If
        Dim parts() As String = result.Split(New Char() {" "c})
        Dim builder As New System.Text.StringBuilder
        For Each part As String In parts
            If Not part.EndsWith(".") Then
                If builder.Length > 0 Then builder.Append(" "c)
                builder.Append(part)
            End If
        Next
        result = builder.ToString
        ' Truncation may split a word; Trim removes a trailing blank left by the cut.
        If result.Length > maxLength Then result = result.Substring(0, maxLength).Trim
        Return result
    End Function

End Class

End Namespace
