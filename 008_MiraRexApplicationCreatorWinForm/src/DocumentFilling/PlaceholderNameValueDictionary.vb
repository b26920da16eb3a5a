Namespace DocumentFilling

    ''' <summary>
    ''' Represents a dictionary of placeholder name and value.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2237:MarkISerializableTypesWithSerializable")>
    Public Class PlaceholderNameValueDictionary
        Inherits Dictionary(Of String, PlaceholderNameValue)

        ''' <summary>
        ''' Initializes a new instance of the <see cref="PlaceholderNameValueDictionary"/> class.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Adds the specified value with the specified placeholder to the <see cref="PlaceholderNameValueDictionary"/>.
        ''' </summary>
        ''' <param name="placeholder">The placeholder name to be used as key.</param>
        ''' <param name="field">The source field of <paramref name="nativeValue"/> and <paramref name="formattedValue"/>.</param>
        ''' <param name="nativeValue">The value to be used to substitute <paramref name="placeholder"/> in the form of the database's native type.</param>
        ''' <param name="formattedValue">The value to be used to substitute <paramref name="placeholder"/> after formatting.</param>
        ''' <exception cref="ArgumentNullException"><paramref name="placeholder"/> = Empty.-or- <paramref name="field"/> = Nothing.-or- <paramref name="nativeValue"/> = Nothing.-or- <paramref name="formattedValue"/> = Nothing.</exception>
        Public Overloads Sub Add(placeholder As String, field As Field, nativeValue As Object, formattedValue As String)
            ' Same rules as the PlaceholderNameValue constructor, checked here so that a rejected
            ' call never adds anything.
            If String.IsNullOrEmpty(placeholder) Then Throw New ArgumentNullException("placeholder")
            If field Is Nothing Then Throw New ArgumentNullException("field")
            If nativeValue Is Nothing Then Throw New ArgumentNullException("nativeValue")
            If formattedValue Is Nothing Then Throw New ArgumentNullException("formattedValue")
            ' Keys are upper-cased so that ReplacePlaceholders, which upper-cases the name it
            ' finds, matches case-insensitively. Entries added through the inherited Add(key,
            ' value) must already use upper-case keys to be found.
            Dim Key As String = placeholder.ToUpper
            ' When a placeholder is added twice, the first value wins and later ones are ignored
            ' without an error.
            If Not Me.ContainsKey(Key) Then
                MyBase.Add(Key, New PlaceholderNameValue(placeholder, field, nativeValue, formattedValue))
            End If
        End Sub

    End Class

End Namespace
