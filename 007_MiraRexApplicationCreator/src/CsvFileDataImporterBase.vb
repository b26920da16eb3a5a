Imports System.Collections.Specialized
Imports System.IO
Imports System.Text
Imports MiraRex.Utilities

''' <summary>
''' Base class to be inherited by classes that provide functionality for importing data from csv files.
''' </summary>
Public MustInherit Class CsvFileDataImporterBase
Inherits FileDataImporterBase

    ''' <summary>
    ''' These reader defaults differ from the exporter's: a semicolon instead of a tab, and the
    ''' system encoding instead of a fixed code page.
    ''' </summary>
    Public Const DefaultFieldSeparator As Char = ";"c
    Public Const DefaultQuoteChar As Char = """"c
    Public Const DefaultRowSeparator As String = vbCrLf

    Private myFieldSeparator As Char = DefaultFieldSeparator
    Private myQuoteCharacter As Char = DefaultQuoteChar
    Private myRowSeparator As String = DefaultRowSeparator
    Private myFirstRowContainsHeaders As Boolean = True
    ''' <summary>
    ''' On .NET Framework this is the system ANSI code page. While detection is on, a byte order
    ''' mark in the file overrides it.
    ''' </summary>
    Private myEncoding As Encoding = Encoding.Default
    Private myDetectEncodingFromByteOrderMarks As Boolean = True
    Private myHeaders As New StringCollection

    ''' <summary>
    ''' Counts the records returned by the reader, header included, starting at 1 for the first one.
    ''' It is used only for error messages.
    ''' </summary>
    Private myCurrentLineNumber As Integer

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Event HeadersRead As EventHandler

    Protected Sub OnHeadersRead()
        RaiseEvent HeadersRead(Me, EventArgs.Empty)
    End Sub

    ''' <see cref="FileDataImporterBase.ImportFile(String)" />
    Protected Overrides Sub ImportFile(ByVal fileName As String)
        OnLogMessage("Importiere " & fileName)
        ' Local copy, so the property is read once per file and only the first record can become
        ' the header.
        Dim firstStringRowExpected As Boolean = myFirstRowContainsHeaders
        myCurrentLineNumber = 0
        Using reader As New StreamReader(fileName, myEncoding, myDetectEncodingFromByteOrderMarks)
            Dim csvReader As New CsvReader(reader, myFieldSeparator, myRowSeparator, myQuoteCharacter)
            Do
                Dim values As StringCollection = csvReader.ReadLineValues
                ' Nothing marks the end of input. Abort is checked after a record has been read,
                ' so that record is dropped.
                If values Is Nothing OrElse Me.Aborted Then Exit Do
                myCurrentLineNumber += 1
                If firstStringRowExpected Then
                    ' Replaces the whole collection. With FirstRowContainsHeaders off, Headers
                    ' keeps whatever an earlier file set, and is initially empty.
                    myHeaders = values
                    firstStringRowExpected = False
                    OnHeadersRead()
                Else
                    Try
                        ImportRow(values)
                    Catch ex As Exception
                        ' Any failure is wrapped with the record number. The first failure ends
                        ' the import and skips OnActionFinished.
                        Throw New ImportException(String.Format("Fehler bei Zeile {0:N0}: {1}.", myCurrentLineNumber, ex.Message), ex)
                    End Try
                End If
            Loop
        End Using
        ' Also raised after an abort.
        OnActionFinished()
    End Sub
    ''' <summary>
    ''' Implements row import logic.
    ''' </summary>
    ''' <param name="values">A <see cref="StringCollection" /> containing the field values of the row to be imported.</param>
    Protected MustOverride Sub ImportRow(ByVal values As StringCollection)

    ''' <summary>
    ''' Gets or sets the <see cref="Encoding"/> to be used to read data from the input file.
    ''' </summary>
    ''' <exception cref="ArgumentNullException">
    ''' <para>The specified value is a <c>null</c> reference (<c>Nothing</c> in Visual Basic).</para>
    ''' </exception>
    ''' <value>
    ''' <para>One of the <see cref="Encoding"/> values.</para>
    ''' <para>The default value is the current system encoding.</para>
    ''' </value>
    Public Property Encoding() As Encoding
        Get
            Return myEncoding
        End Get
        Set(ByVal value As Encoding)
            If value Is Nothing Then Throw New ArgumentNullException("Encoding")
            myEncoding = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating whether the input file encoding is detected from byte order marks when reading data from the input file.
    ''' </summary>
    ''' <value>
    ''' <para>One of the <see cref="Boolean"/> values.</para>
    ''' <para>The default value is <c>True</c>.</para>
    ''' </value>
    Public Property DetectEncodingFromByteOrderMarks() As Boolean
        Get
            Return myDetectEncodingFromByteOrderMarks
        End Get
        Set(ByVal value As Boolean)
            myDetectEncodingFromByteOrderMarks = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the field separator string to be used.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="Char"/> value.</para>
    ''' <para>The default value is <see cref="DefaultFieldSeparator"/> which is a semicolon (";").</para>
    ''' </value>
    Public Property FieldSeparator() As Char
        Get
            Return myFieldSeparator
        End Get
        Set(ByVal value As Char)
            myFieldSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the row separator string to be used.
    ''' </summary>
    ''' <exception cref="ArgumentNullException">
    ''' <para>The specified value is a <c>null</c> reference (<c>Nothing</c> in Visual Basic).</para>
    ''' </exception>
    ''' <value>
    ''' <para>A <see cref="String"/>.</para>
    ''' <para>The default value is <see cref="DefaultRowSeparator"/> which is a combination of carriage return and linefeed <c>(vbCrLf)</c>.</para>
    ''' </value>
    Public Property RowSeparator() As String
        Get
            Return myRowSeparator
        End Get
        Set(ByVal value As String)
            ' An empty string is rejected too, with ArgumentNullException.
            If String.IsNullOrEmpty(value) Then Throw New ArgumentNullException("RowSeparator")
            myRowSeparator = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the character to be used to denote quoting for values to be imported.
    ''' </summary>
    ''' <value>
    ''' <para>A <see cref="Char"/> value.</para>
    ''' <para>The default value is <see cref="DefaultQuoteChar"/> which is the double quote ('"') character.</para>
    ''' </value>
    Public Property QuoteChar() As Char
        Get
            Return myQuoteCharacter
        End Get
        Set(ByVal value As Char)
            myQuoteCharacter = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that indicates whether the first row of the input file surely contains the field names.
    ''' </summary>
    ''' <value>
    ''' <para>One of the <see cref="Boolean"/> values.</para>
    ''' <para>The default value is <c>True</c>.</para>
    ''' </value>
    Public Property FirstRowContainsHeaders() As Boolean
        Get
            Return myFirstRowContainsHeaders
        End Get
        Set(ByVal value As Boolean)
            myFirstRowContainsHeaders = value
        End Set
    End Property

    ''' <summary>
    ''' Gets a <see cref="System.Collections.Specialized.StringCollection" /> object containing the field headers.
    ''' </summary>
    Public ReadOnly Property Headers() As StringCollection
        Get
            Return myHeaders
        End Get
    End Property

End Class
