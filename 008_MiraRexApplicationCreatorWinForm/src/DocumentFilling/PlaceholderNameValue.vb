Namespace DocumentFilling

    ''' <summary>
    ''' Represents a single value with a placeholder name.
    ''' </summary>
    Public Class PlaceholderNameValue

        ''' <summary>
        ''' Initializes a new instance of the <see cref="PlaceholderNameValue"/> class with the specified name and value.
        ''' </summary>
        ''' <param name="name">The placeholder name.</param>
        ''' <param name="field">The source field of <paramref name="nativeValue"/> and <paramref name="formattedValue"/>.</param>
        ''' <param name="nativeValue">The value used to substitute the placeholder in the form of the database's native type.</param>
        ''' <param name="formattedValue">The value used to substitute the placeholder after formatting.</param>
        ''' <exception cref="ArgumentNullException"><paramref name="name"/> = Empty.-or- <paramref name="field"/> = Nothing.-or- <paramref name="nativeValue"/> = Nothing.-or- <paramref name="formattedValue"/> = Nothing.</exception>
        Public Sub New(name As String, field As Field, nativeValue As Object, formattedValue As String)
            ' All four values are mandatory. An empty name throws ArgumentNullException too, while
            ' an empty formattedValue is accepted and lets the placeholder vanish.
            If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
            If field Is Nothing Then Throw New ArgumentNullException("field")
            If nativeValue Is Nothing Then Throw New ArgumentNullException("nativeValue")
            If formattedValue Is Nothing Then Throw New ArgumentNullException("formattedValue")
            ' Name keeps the caller's casing. Only the dictionary key is upper-cased.
            Me._Name = name
            Me._Field = field
            Me._NativeValue = nativeValue
            Me._FormattedValue = formattedValue
        End Sub

        ''' <summary>
        ''' Gets the placeholder name. 
        ''' </summary>
        Public ReadOnly Property Name() As String

        ''' <summary>
        ''' Gets the source field of <see cref="NativeValue">NativeValue</see> and <see cref="FormattedValue">FormattedValue</see>.
        ''' </summary>
        Public ReadOnly Property Field() As Field

        ''' <summary>
        ''' Gets the value used to substitute the placeholder in the form of the database's native type. 
        ''' </summary>
        Public ReadOnly Property NativeValue() As Object

        ''' <summary>
        ''' Gets the value used to substitute the placeholder after formatting.
        ''' </summary>
        Public ReadOnly Property FormattedValue() As String

        ''' <summary>
        ''' Returns a string that represents the current object.
        ''' </summary>
        ''' <returns>A string that represents the current object.</returns>
        Public Overrides Function ToString() As String
            ' For example, name "Total" with formatted value "12.50" gives "{Total} = 12.50".
            Return "{" & Me.Name & "} = " & Me.FormattedValue
        End Function

    End Class

End Namespace
