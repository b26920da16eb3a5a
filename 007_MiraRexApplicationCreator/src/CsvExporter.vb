Imports System.ComponentModel
Imports System.IO
Imports System.Text

''' <summary>
''' Provides functionality for saving view-based data to comma separated value files.
''' </summary>
Public Class CsvExporter
Inherits Component
Implements IFileDataExporter

    ''' <summary>
    ''' Position data handed to the overridable write hooks. All indexes are zero-based.
    ''' RowIndexTotal counts rows across all result sets, so it can never be smaller than
    ''' RowIndexInResultSet.
    ''' </summary>
    Protected Class WriteEndArgs
        Friend Sub New(ByVal targetWriter As StreamWriter, ByVal resultSetIndex As Integer, _
                       ByVal rowIndexInResultSet As Integer, ByVal rowIndexTotal As Integer)
            If targetWriter Is Nothing Then Throw New ArgumentNullException("targetWriter")
            If resultSetIndex < 0 Then Throw New ArgumentOutOfRangeException("resultSetIndex", "resultSetIndex must not be negative.")
            If rowIndexInResultSet < 0 Then Throw New ArgumentOutOfRangeException("rowIndexInResultSet", "rowIndexInResultSet must not be negative.")
            ' Example: third row of the second result set, after 10 rows in the first set, gives
            ' resultSetIndex 1, rowIndexInResultSet 2 and rowIndexTotal 12.
            If rowIndexTotal < rowIndexInResultSet Then Throw New ArgumentOutOfRangeException("rowIndexTotal", "rowIndexTotal must not be smaller than rowIndexInResultSet.")
            myTargetWriter = targetWriter
            myResultSetIndex = resultSetIndex
            myRowIndexInResultSet = rowIndexInResultSet
            myRowIndexTotal = rowIndexTotal
        End Sub

        Public ReadOnly Property TargetWriter() As StreamWriter
            Get
                Return myTargetWriter
            End Get
        End Property
        Public ReadOnly Property ResultSetIndex() As Integer
            Get
                Return myResultSetIndex
            End Get
        End Property
        Public ReadOnly Property RowIndexInResultSet() As Integer
            Get
                Return myRowIndexInResultSet
            End Get
        End Property
        Public ReadOnly Property RowIndexTotal() As Integer
            Get
                Return myRowIndexTotal
            End Get
        End Property

        Private myTargetWriter As StreamWriter
        Private myResultSetIndex As Integer
        Private myRowIndexInResultSet As Integer
        Private myRowIndexTotal As Integer
    End Class

    ''' <summary>
    ''' Adds the column data for one value. FormattingField is Nothing for stored procedure exports,
    ''' which makes WriteValue format through the name mapper instead.
    ''' </summary>
    Protected Class WriteValueArgs
        Inherits WriteEndArgs
        Friend Sub New(ByVal targetWriter As StreamWriter, ByVal resultSetIndex As Integer, _
                       ByVal rowIndexInResultSet As Integer, ByVal rowIndexTotal As Integer, _
                       ByVal columnIndex As Integer, ByVal columnName As String, _
                       ByVal columnValue As Object, ByVal isNativeString As Boolean, _
                       ByVal formattingField As Field)
            MyBase.New(targetWriter, resultSetIndex, rowIndexInResultSet, rowIndexTotal)
            If columnIndex < 0 Then Throw New ArgumentOutOfRangeException("columnIndex", "columnIndex must not be negative.")
            ' An empty name, as reported for a computed column without an alias, is accepted.
            If columnName Is Nothing Then Throw New ArgumentNullException("columnName")
            ' Database nulls arrive from the reader as DBNull, not Nothing, so they pass this
            ' check.
            If columnValue Is Nothing Then Throw New ArgumentNullException("columnValue")
            myColumnIndex = columnIndex
            myColumnName = columnName
            myColumnValue = columnValue
            myIsNativeString = isNativeString
            myFormattingField = formattingField
        End Sub

        Public ReadOnly Property ColumnIndex() As Integer
            Get
                Return myColumnIndex
            End Get
        End Property
        Public ReadOnly Property ColumnName() As String
            Get
                Return myColumnName
            End Get
        End Property
        Public ReadOnly Property ColumnValue() As Object
            Get
                Return myColumnValue
            End Get
        End Property
        Public ReadOnly Property IsNativeString() As Boolean
            Get
                Return myIsNativeString
            End Get
        End Property
        Public ReadOnly Property FormattingField() As Field
            Get
                Return myFormattingField
            End Get
        End Property

        Private myColumnName As String
        Private myColumnValue As Object
        Private myIsNativeString As Boolean
        Private myFormattingField As Field
        Private myColumnIndex As Integer
    End Class

    ''' <summary>
    ''' Adding to the container ties the disposal of this instance to the container.
    ''' </summary>
    Public Sub New(ByVal Container As IContainer)
        ' Runs this class's parameterless constructor first, so InitializeComponent has run before
        ' the instance is registered.
        MyClass.New()
        Container.Add(Me)
    End Sub
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Releases the resources used by this instance.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Designer Generated Code "

    'Component overrides dispose to clean up the component list.
    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Occurs when the value of the <see cref="CharacterSet"/> property has changed.
    ''' </summary>
    Public Event CharacterSetChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="CharacterSetChanged"/> event.
    ''' </summary>
    ''' <param name="e">The arguments to be passed to the event.</param>
    Protected Sub OnCharacterSetChanged(ByVal e As EventArgs)
        RaiseEvent CharacterSetChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Occurs when the value of the <see cref="FieldDelimiter"/> property has changed.
    ''' </summary>
    Public Event FieldDelimiterChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="FieldDelimiterChanged"/> event.
    ''' </summary>
    ''' <param name="e">The arguments to be passed to the event.</param>
    Protected Sub OnFieldDelimiterChanged(ByVal e As EventArgs)
        RaiseEvent FieldDelimiterChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Occurs when the value of the <see cref="BracketCharacter"/> property has changed.
    ''' </summary>
    Public Event BracketCharacterChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="BracketCharacterChanged"/> event.
    ''' </summary>
    ''' <param name="e">The arguments to be passed to the event.</param>
    Protected Sub OnBracketCharacterChanged(ByVal e As EventArgs)
        RaiseEvent BracketCharacterChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Occurs when the value of the <see cref="BracketStyle"/> property has changed.
    ''' </summary>
    Public Event BracketStyleChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="BracketStyleChanged"/> event.
    ''' </summary>
    ''' <param name="e">The arguments to be passed to the event.</param>
    Protected Sub OnBracketStyleChanged(ByVal e As EventArgs)
        RaiseEvent BracketStyleChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Occurs when the value of the <see cref="RowDelimiter"/> property has changed.
    ''' </summary>
    Public Event RowDelimiterChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="RowDelimiterChanged"/> event.
    ''' </summary>
    ''' <param name="e">The arguments to be passed to the event.</param>
    Protected Sub OnRowDelimiterChanged(ByVal e As EventArgs)
        RaiseEvent RowDelimiterChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Occurs when the value of the <see cref="AppendEof"/> property has changed.
    ''' </summary>
    Public Event AppendEofChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="AppendEofChanged"/> event.
    ''' </summary>
    ''' <param name="e">The arguments to be passed to the event.</param>
    Protected Sub OnAppendEofChanged(ByVal e As EventArgs)
        RaiseEvent AppendEofChanged(Me, e)
    End Sub
    ''' <summary>
    ''' Occurs when the value of the <see cref="FileName"/> property has changed.
    ''' </summary>
    Public Event FileNameChanged As EventHandler

    ''' <summary>
    ''' Raises the <see cref="FileNameChanged"/> event.
    ''' </summary>
    ''' <param name="e">The arguments to be passed to the event.</param>
    Protected Sub OnFileNameChanged(ByVal e As EventArgs)
        RaiseEvent FileNameChanged(Me, e)
    End Sub

    ''' <summary>
    ''' These defaults give tab-separated Windows-1252 text with CRLF rows, quoted only where
    ''' needed.
    ''' </summary>
    Private myCharacterSet As CsvExporterCharacterSet = CsvExporterCharacterSet.WindowsAnsi
    Private myFieldDelimiter As String = ControlChars.Tab
    Private myBracketCharacter As Char = """"c
    Private myBracketStyle As CsvExporterBracketStyle = CsvExporterBracketStyle.OnlyWhenNeeded
    Private myRowDelimiter As String = vbCrLf
    Private myAppendEof As Boolean = False
    Private myFileName As String = String.Empty
    Private myHeaders As Boolean = True
    Private myFieldNameFormattingMapper As New FieldNameFormattingMapper
    Private myCustomHeader As String = String.Empty
    Private myReplacementCharacters As New Dictionary(Of Char, Char)

    ''' <summary>
    ''' Wraps a value in the bracket character according to BracketStyle. isString only matters for
    ''' AlwaysOnStrings.
    ''' </summary>
    Private Function BracketedValue(ByVal value As String, ByVal isString As Boolean) As String
        Dim bracketValue As Boolean
        Select Case myBracketStyle
            Case CsvExporterBracketStyle.OnlyWhenNeeded
                ' An empty field or row delimiter is found by IndexOf in every value, so with such
                ' a delimiter every value gets bracketed.
                bracketValue = (value.IndexOf(myFieldDelimiter) >= 0 OrElse value.IndexOf(myBracketCharacter) >= 0 OrElse value.IndexOf(myRowDelimiter) >= 0)
            Case CsvExporterBracketStyle.AlwaysOnStrings
                ' Strings are always bracketed. Other values are bracketed only when they contain
                ' the field delimiter, the bracket character or the row delimiter. Example with a
                ' semicolon delimiter: a number formatted as 1,5 stays bare, while the text abc
                ' becomes "abc".
                bracketValue = ((Not (Not isString AndAlso value.IndexOf(myFieldDelimiter) < 0 AndAlso value.IndexOf(myBracketCharacter) < 0)) OrElse value.IndexOf(myRowDelimiter) >= 0)
            Case CsvExporterBracketStyle.Always
                bracketValue = True
            Case CsvExporterBracketStyle.Never
                bracketValue = False
        End Select
        ' Embedded bracket characters are doubled, so a"b becomes "a""b".
        If bracketValue Then Return myBracketCharacter & value.Replace(myBracketCharacter, myBracketCharacter & myBracketCharacter) & myBracketCharacter
        Return value
    End Function
    ''' <summary>
    ''' Writes the optional header line and then every row of every result set. Returns the number
    ''' of data rows written, header excluded.
    ''' </summary>
    Private Function ExportData(ByVal accessor As DataAccessor, ByVal writer As StreamWriter, ByVal transaction As System.Data.IDbTransaction, ByVal ParamArray parameters() As Object) As Integer
        Dim row As Integer
        If accessor.Procedure Is Nothing Then
            ' Only the first table of the first view part supplies the columns. Its display fields
            ' fix both the header order and the value order.
            Dim firstPart As ViewPart = accessor.View.ViewParts(0)
            Dim firstTable As ViewTable = firstPart.ViewTables(0)
            If myHeaders Then
                If myCustomHeader.Length = 0 Then
                    Dim delimiterWrittenBefore As Boolean = False
                    For Each displayField As ViewField In firstTable.DisplayFields
                        ' This filter must match the one in the value loop below, or header and
                        ' data columns shift against each other.
                        If displayField.IsUserField AndAlso (Not TypeOf displayField.Field Is FieldTypes.ReferenceField) Then
                            If delimiterWrittenBefore Then
                                writer.Write(myFieldDelimiter)
                            Else
                                delimiterWrittenBefore = True
                            End If
                            writer.Write(BracketedValue(displayField.Field.FriendlyName, True))
                        End If
                    Next displayField
                Else
                    ' The custom header is written verbatim, without bracketing or replacements.
                    ' Only the row delimiter is added after it.
                    writer.Write(myCustomHeader)
                End If
                writer.Write(myRowDelimiter)
            End If

            Using reader As System.Data.IDataReader = accessor.ExecuteReader(transaction, System.Data.CommandBehavior.Default, parameters)
                ' The upper bound only makes this an open-ended loop. The real exit is when
                ' NextResult returns False.
                For resultSetIndex As Integer = 0 To Int32.MaxValue
                    Dim resultSetRow As Integer = 0
                    Do While reader.Read
                        Dim value As Object
                        ' Reset for every row, so each row starts without a leading delimiter.
                        Dim delimiterWrittenBefore As Boolean = False
                        Dim column As Integer = 0
                        For Each displayField As ViewField In firstTable.DisplayFields
                            If displayField.IsUserField AndAlso (Not TypeOf displayField.Field Is FieldTypes.ReferenceField) Then
                                If delimiterWrittenBefore Then
                                    writer.Write(myFieldDelimiter)
                                Else
                                    delimiterWrittenBefore = True
                                End If
                                ' Columns are looked up by display field name, so the reader must
                                ' return a column of that name for every exported field.
                                value = reader.GetValue(reader.GetOrdinal(displayField.Name))
                                ' Taken before the replacements below, which turn the value into
                                ' text. Bracketing therefore still follows the original type.
                                Dim isString As Boolean = (TypeOf displayField.Field Is FieldTypes.StringField) OrElse (TypeOf value Is String)
                                ' A non-empty table turns every value into its ToString text, so
                                ' formatters then receive a String and DBNull becomes an empty
                                ' string. Keys are applied in turn, so a replacement character
                                ' that is also a key may be replaced again.
                                For Each replacement As Char In myReplacementCharacters.Keys
                                    value = value.ToString.Replace(replacement, myReplacementCharacters(replacement))
                                Next replacement
                                WriteValue(New WriteValueArgs(writer, resultSetIndex, resultSetRow, row, column, displayField.Name, value, isString, displayField.Field))
                                column += 1
                            End If
                        Next displayField
                        ' The row delimiter follows every row, including the last.
                        WriteRowEnd(New WriteEndArgs(writer, resultSetIndex, resultSetRow, row))
                        resultSetRow += 1
                        ' row counts across all result sets and becomes the return value.
                        row += 1
                    Loop
                    If Not reader.NextResult() Then
                        ' The file end is written once, after the last result set, carrying that
                        ' set's index and the final counts. With no rows at all it still runs.
                        WriteFileEnd(New WriteEndArgs(writer, resultSetIndex, resultSetRow, row))
                        Exit For
                    End If
                Next resultSetIndex
            End Using
        Else
            ' In the procedure branch the columns come from the reader itself, so the reader is
            ' opened before the header is written.
            Using reader As System.Data.IDataReader = accessor.ExecuteReader(transaction, System.Data.CommandBehavior.Default, parameters)
                If myHeaders Then
                    If myCustomHeader.Length = 0 Then
                        ' Header names come from the first result set only. Later result sets are
                        ' written under the same header, whatever their columns.
                        For fieldIndex As Integer = 0 To reader.FieldCount - 1
                            If fieldIndex > 0 Then writer.Write(myFieldDelimiter)
                            writer.Write(BracketedValue(reader.GetName(fieldIndex), True))
                        Next fieldIndex
                    Else
                        writer.Write(myCustomHeader)
                    End If
                    writer.Write(myRowDelimiter)
                End If
                For resultSetIndex As Integer = 0 To Int32.MaxValue
                    Dim resultSetRow As Integer = 0
                    Do While reader.Read
                        Dim delimiterWrittenBefore As Boolean = False
                        For fieldIndex As Integer = 0 To reader.FieldCount - 1
                            If delimiterWrittenBefore Then
                                writer.Write(myFieldDelimiter)
                            Else
                                delimiterWrittenBefore = True
                            End If
                            Dim value As Object = reader.GetValue(fieldIndex)
                            ' No field type is known here, so only actual String values count as
                            ' strings for bracketing.
                            Dim isString As Boolean = (TypeOf value Is String)
                            For Each replacement As Char In myReplacementCharacters.Keys
                                value = value.ToString.Replace(replacement, myReplacementCharacters(replacement))
                            Next replacement
                            WriteValue(New WriteValueArgs(writer, resultSetIndex, resultSetRow, row, fieldIndex, reader.GetName(fieldIndex), value, isString, Nothing))
                        Next fieldIndex
                        WriteRowEnd(New WriteEndArgs(writer, resultSetIndex, resultSetRow, row))
                        resultSetRow += 1
                        row += 1
                    Loop
                    If Not reader.NextResult Then
                        WriteFileEnd(New WriteEndArgs(writer, resultSetIndex, resultSetRow, row))
                        Exit For
                    End If
                Next resultSetIndex
            End Using
        End If
        Return row
    End Function

    ''' <summary>
    ''' Writes one value to the output file.
    ''' </summary>
    ''' <param name="args">An <see cref="WriteValueArgs"/> instance containing the parameters main for performing the operation.</param>
    ''' <remarks>
    ''' <para>The default implementation calls the <see cref="WriteFormattedValue" /> method.</para>
    ''' </remarks>
    Protected Overridable Sub WriteValue(ByVal args As WriteValueArgs)
        ' Without a field the mapper chooses the format by column name.
        If args.FormattingField Is Nothing Then
            WriteFormattedValue(args, myFieldNameFormattingMapper.FormatValue(args.ColumnValue, args.ColumnName))
        Else
            WriteFormattedValue(args, args.FormattingField.FormatValue(args.ColumnValue))
        End If
    End Sub
    ''' <summary>
    ''' Writes one formatted value to the output file.
    ''' </summary>
    ''' <param name="args">An <see cref="WriteValueArgs"/> instance containing the parameters main for performing the operation.</param>
    ''' <param name="formattedValue">A <see cref="String"/> that contains the formatted representation of the value.</param>
    ''' <remarks>
    ''' <para>The default implementation calls the <see cref="WriteFormattedAndBracketedValue" /> method.</para>
    ''' </remarks>
    Protected Overridable Sub WriteFormattedValue(ByVal args As WriteValueArgs, ByVal formattedValue As String)
        ' Bracketing is decided on the formatted text, so a delimiter produced by formatting, such
        ' as a decimal comma, is also detected.
        WriteFormattedAndBracketedValue(args, BracketedValue(formattedValue, args.IsNativeString))
    End Sub
    ''' <summary>
    ''' Writes one formatted and bracketed value to the output file.
    ''' </summary>
    ''' <param name="args">An <see cref="WriteValueArgs"/> instance containing the parameters main for performing the operation.</param>
    ''' <param name="formattedAndBracketedValue">A <see cref="String"/> that contains the formatted and bracketed representation of the value.</param>
    Protected Overridable Sub WriteFormattedAndBracketedValue(ByVal args As WriteValueArgs, ByVal formattedAndBracketedValue As String)
        args.TargetWriter.Write(formattedAndBracketedValue)
    End Sub
    ''' <summary>
    ''' Writes the row end to the output file, should be called after all values in one row have been written.
    ''' </summary>
    ''' <param name="args">An <see cref="WriteEndArgs"/> instance containing the parameters main for performing the operation.</param>
    Protected Overridable Sub WriteRowEnd(ByVal args As WriteEndArgs)
        args.TargetWriter.Write(RowDelimiter)
    End Sub
    ''' <summary>
    ''' Writes the file end to the output file, should be called as last thing when exporting the data.
    ''' </summary>
    ''' <param name="args">An <see cref="WriteEndArgs"/> instance containing the parameters main for performing the operation.</param>
    Protected Overridable Sub WriteFileEnd(ByVal args As WriteEndArgs)
        ' Character 26 is Ctrl+Z, the DOS end-of-file marker. It is written after the final row
        ' delimiter.
        If AppendEof Then args.TargetWriter.Write(ChrW(26))
    End Sub

    ''' <summary>
    ''' Gets a table that contains replacement characters to be used.
    ''' </summary>
    ''' <value>
    ''' <para>The key values specify the unwanted characters within the input, the corresponding values specify the respective replacement characters to be used for the exported data.</para>
    ''' <para>A <see cref="Dictionary(Of Char, Char)"/> value.</para>
    ''' <para>The table is empty by default.</para>
    ''' </value>
    ''' <remarks>
    ''' Use the table to declare replacement for unwanted characters, e. g. "zero width space".
    ''' </remarks>
    Public ReadOnly Property ReplacementCharacters() As Dictionary(Of Char, Char)
        Get
            ' This returns the live table. Changes take effect on the next export.
            Return myReplacementCharacters
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the character set to be used to encode the resulting data file.
    ''' </summary>
    ''' <value>
    ''' <para>One of the <see cref="CsvExporterCharacterSet"/> values.</para>
    ''' <para>The default value is <see cref="CsvExporterCharacterSet.WindowsAnsi"/>.</para>
    ''' </value>
    Public Property CharacterSet() As CsvExporterCharacterSet
        Get
            Return myCharacterSet
        End Get
        Set(ByVal value As CsvExporterCharacterSet)
            If value <> myCharacterSet Then
                myCharacterSet = value
                OnCharacterSetChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the field delimiter to be written as separator between any two values within a row.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="String"/> value that denotes the field delimiters.</para>
    ''' <para>The value must not be <c>null</c> (<c>Nothing</c> in Visual Basic).</para>
    ''' <para>The default value is the tabulator character.</para>
    ''' </value>
    ''' <exception cref="ArgumentNullException">
    ''' <para>The specified value is a <c>null</c> reference (<c>Nothing</c> in Visual Basic).</para>
    ''' </exception>
    Public Property FieldDelimiter() As String
        Get
            Return myFieldDelimiter
        End Get
        Set(ByVal value As String)
            ' An empty string is accepted. With OnlyWhenNeeded it causes every value to be
            ' bracketed.
            If value Is Nothing Then Throw New ArgumentNullException("FieldDelimiter")
            If value <> myFieldDelimiter Then
                myFieldDelimiter = value
                OnFieldDelimiterChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the string delimiter character.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="Char"/> value that denotes the string delimiter.</para>
    ''' <para>The default value is the double quote (") character.</para>
    ''' </value>
    Public Property BracketCharacter() As Char
        Get
            Return myBracketCharacter
        End Get
        Set(ByVal value As Char)
            If value <> myBracketCharacter Then
                myBracketCharacter = value
                OnBracketCharacterChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the conditions under which values are to be delimited by the bracket character.
    ''' </summary>
    ''' <value>
    ''' <para>One of the <see cref="CsvExporterBracketStyle"/> values.</para>
    ''' <para>The default value is <see cref="CsvExporterBracketStyle.OnlyWhenNeeded"/>.</para>
    ''' </value>
    Public Property BracketStyle() As CsvExporterBracketStyle
        Get
            Return myBracketStyle
        End Get
        Set(ByVal value As CsvExporterBracketStyle)
            If value <> myBracketStyle Then
                myBracketStyle = value
                OnBracketStyleChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the row delimiter to be written as separator between any two lines of data.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="String"/> value that denotes the row delimiters.</para>
    ''' <para>The value must not be <c>null</c> (<c>Nothing</c> in Visual Basic).</para>
    ''' <para>The default value is the combination of carriage return and line feed characters.</para>
    ''' </value>
    ''' <exception cref="ArgumentNullException">
    ''' <para>The specified value is a <c>null</c> reference (<c>Nothing</c> in Visual Basic).</para>
    ''' </exception>
    Public Property RowDelimiter() As String
        Get
            Return myRowDelimiter
        End Get
        Set(ByVal value As String)
            ' An empty string is accepted. Rows then run together, and with OnlyWhenNeeded every
            ' value is bracketed.
            If value Is Nothing Then Throw New ArgumentNullException("RowDelimiter")
            If value <> myRowDelimiter Then
                myRowDelimiter = value
                OnRowDelimiterChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether an EOF character is written to the end of the file.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="Boolean"/> value.</para>
    ''' <para>The default value is <c>False</c>.</para>
    ''' </value>
    Public Property AppendEof() As Boolean
        Get
            Return myAppendEof
        End Get
        Set(ByVal value As Boolean)
            If value <> myAppendEof Then
                myAppendEof = value
                OnAppendEofChanged(EventArgs.Empty)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether names should be written to the first row of the output.
    ''' </summary>
    ''' <value>
    ''' <para>One of the <see cref="Boolean"/> values.</para>
    ''' <para>The default value is <c>True</c>.</para>
    ''' </value>
    Public Property Headers() As Boolean
        Get
            Return myHeaders
        End Get
        Set(ByVal value As Boolean)
            ' No change event is raised for this property.
            myHeaders = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a custom header to be used if no automatic ones are.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="String"/> value containing the flat CSV header.</para>
    ''' <para>The default value is <see cref="String.Empty"/>.</para>
    ''' </value>
    ''' <remarks>
    ''' <para>If <see cref="Headers"/> is true (default) and this property is set to
    ''' an other value than <see cref="String.Empty"/>, then this string will be printed with exact
    ''' that line contents instead of the headers derived by db object field names.</para>
    ''' <para>Setting the value to <c>null</c> (<c>Nothing</c> in Visual Basic) resets it to <see cref="String.Empty"/>.</para>
    ''' </remarks>
    Public Property CustomHeader() As String
        Get
            Return myCustomHeader
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                myCustomHeader = String.Empty
            Else
                myCustomHeader = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the output file.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="String"/> value.</para>
    ''' <para>The default value is <see cref="String.Empty"/>.</para>
    ''' </value>
    Public Property FileName() As String Implements IFileDataExporter.FileName
        Get
            Return myFileName
        End Get
        Set(ByVal value As String)
            ' Nothing resets the name to empty without raising FileNameChanged.
            If value Is Nothing Then
                myFileName = String.Empty
            ElseIf value <> myFileName Then
                myFileName = value
                OnFileNameChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets a <see cref="FieldNameFormattingMapper"/> object that contains formatting prototype mappings to be used in case of Field/Filter name mismatches.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="FieldNameFormattingMapper"/> object.</para>
    ''' </value>
    Public ReadOnly Property FieldNameFormattingMapper() As FieldNameFormattingMapper
        Get
            Return myFieldNameFormattingMapper
        End Get
    End Property

    ''' <summary>Exports view data using the specified <see cref="DataAccessor"/>.</summary>
    ''' <param name="accessor">The <see cref="DataAccessor"/> to be exported.</param>
    ''' <returns>An <see cref="Integer"/> value denoting the number of exported records.</returns>
    Public Function ExportData(ByVal accessor As DataAccessor) As Integer Implements IFileDataExporter.ExportData
        ' An empty array, not Nothing, is passed as the parameters.
        Return ExportData(accessor, Nothing, New Object() {})
    End Function
    ''' <summary>Exports view data using the specified <see cref="DataAccessor"/> and the supplied parameters.</summary>
    ''' <param name="accessor">The <see cref="DataAccessor"/> to be exported.</param>
    ''' <param name="parameters">A <see cref="ParamArrayAttribute"/> specifying the <see cref="ViewFilter"/> values to be used for the export.</param>
    ''' <returns>An <see cref="Integer"/> value denoting the number of exported records.</returns>
    Public Function ExportData(ByVal accessor As DataAccessor, ByVal ParamArray parameters() As Object) As Integer Implements IFileDataExporter.ExportData
        Return ExportData(accessor, Nothing, parameters)
    End Function
    ''' <summary>Exports view data using the specified <see cref="DataAccessor"/> and transaction.</summary>
    ''' <param name="accessor">The <see cref="DataAccessor"/> to be exported.</param>
    ''' <param name="transaction">The <see cref="System.Data.IDbTransaction"/> to be used or <c>null</c> (<c>Nothing</c> in Visual Basic).</param>
    ''' <returns>An <see cref="Integer"/> value denoting the number of exported records.</returns>
    Public Function ExportData(ByVal accessor As DataAccessor, ByVal transaction As System.Data.IDbTransaction) As Integer
        Return ExportData(accessor, transaction, New Object() {})
    End Function
    ''' <summary>Exports view data using the specified <see cref="DataAccessor"/> and transaction and the supplied parameters.</summary>
    ''' <param name="accessor">The <see cref="DataAccessor"/> to be exported.</param>
    ''' <param name="transaction">The <see cref="System.Data.IDbTransaction"/> to be used or <c>null</c> (<c>Nothing</c> in Visual Basic).</param>
    ''' <param name="parameters">A <see cref="ParamArrayAttribute"/> specifying the <see cref="ViewFilter"/> values to be used for the export.</param>
    ''' <returns>An <see cref="Integer"/> value denoting the number of exported records.</returns>
    Public Function ExportData(ByVal accessor As DataAccessor, ByVal transaction As System.Data.IDbTransaction, ByVal ParamArray parameters() As Object) As Integer
        ' Code pages: 437 is IBM PC, 1252 Windows Latin-1, 65000 UTF-7 and 65001 UTF-8. Any other
        ' value leaves 0, which GetEncoding maps to the system default ANSI code page.
        Dim codePage As Integer
        Select Case myCharacterSet
            Case CsvExporterCharacterSet.IbmAscii : codePage = 437
            Case CsvExporterCharacterSet.WindowsAnsi : codePage = 1252
            Case CsvExporterCharacterSet.Utf7Unicode : codePage = 65000
            Case CsvExporterCharacterSet.Utf8Unicode : codePage = 65001
        End Select
        ' An existing file is overwritten. Returning inside Using still disposes the writer, which
        ' flushes the buffered text to the file.
        Using writer As New StreamWriter(FileName, False, Encoding.GetEncoding(codePage))
            Return ExportData(accessor, writer, transaction, parameters)
        End Using
    End Function
End Class
