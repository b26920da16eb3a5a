''' <summary>
''' Reads CSV files. Usage:
''' <code>
''' Using fileReader as TextReader  = New StreamReader("csv.csv")
'''    Dim reader as CsvReader = New CsvReader(fileReader, Me.myFieldSeparator, vbCrLf, Me.myQuoteCharacter)
'''    Dim line as StringCollection = reader.ReadLineValues
'''
'''    While line Is Nothing = False
'''        DoSomethingWithTheLine(line)
'''        line = reader.ReadLineValues
'''    End While
''' End Using
''' </code>
''' </summary>
Public Class CsvReader
    ''' <summary>The stream containing the CSV file.</summary>
    Private mySourceReader As IO.TextReader

    ''' <summary>The field separator.</summary>
    Private myFieldSeparator As Char

    ''' <summary>The row separator. Often vbCrLf.</summary>
    Private myRowSeparator As String

    ''' <summary>The quote character.</summary>
    Private myQuoteCharacter As Char

    ''' <summary>
    ''' Creates a new Csv reader.
    ''' </summary>
    ''' <param name="sourceReader">The stream containing the CSV file.</param>
    ''' <param name="fieldSeparator">The field separator</param>
    ''' <param name="rowSeparator">The row separator. Often vbCrLf.</param>
    ''' <param name="quoteCharacter">The quote character.</param>
    Public Sub New(ByVal sourceReader As IO.TextReader, ByVal fieldSeparator As Char, ByVal rowSeparator As String, ByVal quoteCharacter As Char)
        If sourceReader Is Nothing Then Throw New ArgumentNullException("sourceReader")
        If String.IsNullOrEmpty(rowSeparator) Then Throw New ArgumentNullException("rowSeparator")
        ' Every character is classified by the first test that matches it, so the field
        ' separator, row separator and quote character must all differ for a row to split in
        ' only one way.
        If fieldSeparator = rowSeparator Or fieldSeparator = quoteCharacter Or rowSeparator = quoteCharacter Then Throw New ArgumentException("fieldSeparator, rowSeparator and quoteCharacter must all be different.")

        mySourceReader = sourceReader
        myFieldSeparator = fieldSeparator
        myRowSeparator = rowSeparator
        myQuoteCharacter = quoteCharacter
    End Sub

    ''' <summary>
    ''' Adds a Char to a string builder. If the string builder is Nothing,
    ''' it is first initialized to a new instance. Then the char is
    ''' appended.
    ''' </summary>
    ''' <param name="ch">The char to append.</param>
    ''' <param name="currentValue">The string builder which will receive the
    ''' char. If it is Nothing, a new instance is created and the char added.
    ''' </param>
    Private Shared Sub TakeChar(ByVal ch As Char, ByRef currentValue As Text.StringBuilder)
        ' A builder that is still Nothing means no character of the value has been read yet.
        ' TakeValue relies on this to skip values that never started.
        If currentValue Is Nothing Then
            currentValue = New Text.StringBuilder()
        End If

        currentValue.Append(ch)
    End Sub

    ''' <summary>
    ''' Adds a value to a collection of values.
    ''' </summary>
    ''' <param name="currentValue">The value to add. If this string builder is
    ''' nothing, nothing is added. Otherwise, a new collection is created if
    ''' required, the value is added to it and the string builder is removed
    ''' and Nothing is assigned to the variable it pointed to - so the same
    ''' string builder cannot be added twice.</param>
    ''' <param name="values">The collection to which the string is to be added.
    ''' If currentValue isn’t Nothing and this is Nothing, this collection is
    ''' created and the value added.</param>
    ''' <remarks>Some consider assigning to a parameter bad form. This is not an FxCop rule yet, but it causes me headache.
    ''' If a method takes an object converts it to a different object, this different object should be returned. However,
    ''' the code then gets slightly longer because the new objects have to be assigned to the parameters in the calling 
    ''' code. Therefore I here use the ByRef-Parameter currentValue to accept the object to be converted and then set 
    ''' that variable to Nothing to prevent its use after conversion. This also saves the calling code the assignment.</remarks>
    Private Shared Sub TakeValue(ByRef currentValue As Text.StringBuilder, ByRef values As Specialized.StringCollection)
        ' When no value has started, nothing is added. This is why a row that ends right after
        ' its last character does not gain an extra empty value.
        If currentValue Is Nothing = False Then
            If values Is Nothing Then
                values = New Specialized.StringCollection()
            End If

            values.Add(currentValue.ToString())
            'This prevents the next use of this variable, which is
            'by convention to be a new variable.
            currentValue = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reads the next line of values from the file.
    ''' </summary>
    ''' <returns>The values of the next line. Nothing if the end of the
    ''' stream has been reached.</returns>
    Public Function ReadLineValues() As Specialized.StringCollection
        ' Rows are read one character at a time straight from the reader. Nothing is read past
        ' the row separator, except the single character that breaks a partial match of a
        ' multi-character separator.
        Dim values As Specialized.StringCollection
        Dim currentValue As Text.StringBuilder
        Dim currentValueIsQuoted As Boolean
        Dim inQuotes As Boolean
        Dim firstRowSeparatorChar As Char
        Dim rowSeparatorLength As Integer
        Dim currentChar As Integer
        Dim actualChar As Char

        values = Nothing
        currentValue = Nothing
        currentValueIsQuoted = False
        inQuotes = False
        ' Only the first character of the row separator starts a row break; the rest are
        ' matched after it. The constructor guarantees the separator has at least one
        ' character.
        firstRowSeparatorChar = myRowSeparator(0)
        rowSeparatorLength = myRowSeparator.Length

        While True
            'Abort loop if no more chars could be read.
            currentChar = mySourceReader.Read()
            If currentChar < 0 Then
                Exit While
            End If

            actualChar = Convert.ToChar(currentChar)

            ' The first quote of a value only marks it as quoted and is not stored. Each later
            ' quote sets inQuotes, which means a quote is pending. A second quote right after
            ' it stores one literal quote. Any other character means the pending quote closed
            ' the value. Example: "a""b" gives a"b.
            If actualChar = myQuoteCharacter Then
                If currentValueIsQuoted Then
                    If inQuotes Then
                        TakeChar(actualChar, currentValue)
                        inQuotes = False
                    Else
                        inQuotes = True
                    End If
                Else
                    currentValueIsQuoted = True
                End If
            ElseIf actualChar = myFieldSeparator AndAlso (inQuotes OrElse currentValueIsQuoted = False) Then
                currentValueIsQuoted = False
                inQuotes = False

                ' An empty field still becomes a value, so a,,b gives three values, the middle
                ' one empty.
                If currentValue Is Nothing Then
                    currentValue = New Text.StringBuilder()
                End If

                TakeValue(currentValue, values)
                ' A fresh builder makes the value after a trailing separator count, so a,
                ' gives "a" and "".
                currentValue = New Text.StringBuilder()
            ElseIf actualChar = firstRowSeparatorChar AndAlso (inQuotes OrElse currentValueIsQuoted = False) Then
                currentValueIsQuoted = False
                inQuotes = False
                TakeValue(currentValue, values)

                ' The remaining characters of the row separator are compared one by one. The
                ' row ends here whether or not they match. A character that does not match has
                ' already been read and is dropped. End of stream also ends the row.
                Dim rowSeparatorIndex As Integer = 1
                While rowSeparatorIndex < rowSeparatorLength
                    currentChar = mySourceReader.Read()

                    If currentChar < 0 Then
                        Exit While
                    End If

                    actualChar = Convert.ToChar(currentChar)

                    If actualChar = myRowSeparator(rowSeparatorIndex) Then
                        rowSeparatorIndex += 1
                    Else
                        Exit While
                    End If
                End While

                ' Leaving the loop here leaves the reader at the start of the next row. A row
                ' with no value is skipped, so a blank line is not taken for the end of the stream.
                If values IsNot Nothing Then Exit While
            Else
                ' A pending quote followed by an ordinary character was a literal quote inside
                ' the value, so it is stored before that character.
                If inQuotes Then
                    TakeChar(myQuoteCharacter, currentValue)
                    inQuotes = False
                End If

                TakeChar(actualChar, currentValue)
            End If
        End While

        ' This stores the last value of the row or of the stream.
        TakeValue(currentValue, values)

        ' Nothing when no row with a value is left before the end of the stream.
        Return values
    End Function
End Class
