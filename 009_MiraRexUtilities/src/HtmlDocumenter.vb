' Builds an HTML page or fragment by appending markup to one StringBuilder, then hands the text
' out through GetHtml. Callers use small Begin and End calls or one-shot calls. A non-empty title
' in the constructor opens html, head and body, and Finish closes them; without a title only a
' fragment is written and Finish adds nothing. Callers must pair each Begin with its End in order,
' because nothing checks nesting. The current heading level shapes every heading tag. A stack of
' first-letter records links FirstLetterLinkList, FirstLetterBookmark and
' FirstLetterLinksFinished, so links to initial letters and their anchors share one prefix.
Imports System.Text
Imports System.Web
Imports System.Globalization
Imports System.Drawing
Imports System.Diagnostics.CodeAnalysis

Public Class HtmlDocumenter
    ''' <summary>
    ''' This is the upper bound of the HTML heading tags h1 to h6, and both IncreaseHeadingLevel and
    ''' the HeadingLevel setter stop here.
    ''' </summary>
    Public Const MaxHeadingLevel As Integer = 6
    Private myFolder As String
    ''' <summary>
    ''' Only NewInternal sets this; Finish reads it to decide whether the closing body and html tags
    ''' are owed.
    ''' </summary>
    Private myUseTitle As Boolean
    ''' <summary>
    ''' Every write method appends here and nothing is ever removed, so the output order is the call
    ''' order.
    ''' </summary>
    Private myStringBuilder As New StringBuilder
    ''' <summary>
    ''' Starts at 1, so a new document writes h1 headings until the level is changed.
    ''' </summary>
    Private myHeadingLevel As Integer = 1
    ''' <summary>
    ''' Each FirstLetterLinkList pushes one entry and FirstLetterLinksFinished pops it, so nested
    ''' letter indexes each keep their own prefix and last letter.
    ''' </summary>
    Private myFirstLetterTableOfContentsInfos As New Stack(Of FirstLetterTableOfContentsInfo)

    Private Sub NewLine()
        myStringBuilder.Append(Environment.NewLine)
    End Sub

    ''' <summary>
    ''' Writes the page head only when a title is given. The style block comes only together with a
    ''' title, so includeStandardStyles has no effect when the title is empty.
    ''' </summary>
    Private Sub NewInternal(ByVal title As String, ByVal includeStandardStyles As Boolean)
        If (String.IsNullOrEmpty(title)) Then
            myUseTitle = False
        Else
            myUseTitle = True
            myStringBuilder.Append("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"">" _
                + "<title>")
            ' The title is encoded so that characters such as < or & cannot break the markup.
            myStringBuilder.Append(HttpUtility.HtmlEncode(title))
            myStringBuilder.Append("</title></head>")
            If includeStandardStyles Then
                Me.NewLine()
                myStringBuilder.Append("<style type=""text/css"">")
                Me.NewLine()
                myStringBuilder.Append("a {text-decoration: none;}")
                Me.NewLine()
                myStringBuilder.Append("table {border-style: none;}")
                Me.NewLine()
                ' Makes the first row of every table bold, so callers can use it as a header row
                ' built from ordinary cells.
                myStringBuilder.Append("tr:first-child {font-weight: bold;}")
                Me.NewLine()
                myStringBuilder.Append("td {border-color: #C0C0C0; border-style: none none solid none;}")
                Me.NewLine()
                myStringBuilder.Append("</style>")
                Me.NewLine()
            End If
            myStringBuilder.Append("<body>")
            Me.NewLine()
        End If
    End Sub

    ''' <summary>
    ''' Writes no head, so the output is a fragment. The level goes through the HeadingLevel setter
    ''' and is therefore checked against 1 to MaxHeadingLevel.
    ''' </summary>
    Public Sub New(ByVal headingLevel As Integer, ByVal myFolder As String)
        MyBase.New()
        NewInternal(Nothing, False)
        Me.HeadingLevel = headingLevel
        Me.Folder = myFolder
    End Sub

    Public Sub New(ByVal title As String)
        MyBase.New()
        NewInternal(title, False)
    End Sub

    Public Sub New(ByVal title As String, ByVal includeStandardStyles As Boolean, ByVal myFolder As String)
        MyBase.New()
        Me.Folder = myFolder
        NewInternal(title, includeStandardStyles)
    End Sub

    Public Overridable Sub IncreaseHeadingLevel()
        ' Throws instead of clamping, so callers that nest sections deeper than h6 get an
        ' exception.
        If myHeadingLevel = MaxHeadingLevel Then Throw New InvalidOperationException("The heading level cannot be increased to more than MaxHeadingLevel.")
        myHeadingLevel += 1
    End Sub

    Public Overridable Sub DecreaseHeadingLevel()
        ' Level 1 is the floor; a call at level 1 throws instead of leaving the level unchanged.
        If myHeadingLevel > 1 Then
            myHeadingLevel -= 1
        Else : Throw New InvalidOperationException("The heading level cannot be decreased to less than 1.")
        End If
    End Sub

    Public Property HeadingLevel() As Integer
        Get
            Return myHeadingLevel
        End Get
        Set(ByVal value As Integer)
            ' Both bounds are tested, so 0 and 7 throw while 1 through 6 are stored.
            If value < 1 Or value > MaxHeadingLevel Then Throw New PropertyOutOfRangeException("HeadingLevel")
            myHeadingLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Folder is only stored and returned; no method of this class reads it.
    ''' </summary>
    Public Property Folder() As String
        Get
            Return myFolder
        End Get
        Set(ByVal value As String)
            myFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Emits the opening tag at the current level, such as &lt;h3&gt; at level 3. The level must
    ''' not change before HeadingEnd, or the closing tag will not match.
    ''' </summary>
    Public Sub HeadingBegin()
        With myStringBuilder
            .Append("<h")
            ' The invariant culture keeps the digit plain whatever the thread culture is.
            .Append(myHeadingLevel.ToString(CultureInfo.InvariantCulture))
            .Append(">")
        End With
    End Sub

    Public Sub HeadingEnd()
        With myStringBuilder
            .Append("</h")
            .Append(myHeadingLevel.ToString(CultureInfo.InvariantCulture))
            .Append(">")
            NewLine()
        End With
    End Sub

    ''' <summary>
    ''' Wraps encoded text in a heading at the current level; empty text is refused, so no empty
    ''' heading tags are written.
    ''' </summary>
    Public Sub Heading(ByVal text As String)
        If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
        HeadingBegin()
        Me.Text(text)
        HeadingEnd()
    End Sub

    Public Sub ParagraphBegin()
        myStringBuilder.Append("<p>")
    End Sub

    Public Sub Paragraph(ByVal text As String)
        If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
        ParagraphBegin()
        Me.Text(text)
        ParagraphEnd()
    End Sub

    ''' <summary>
    ''' Lets callers pass optional text that is skipped when empty, where Paragraph would throw.
    ''' </summary>
    Public Sub ParagraphIfNotEmpty(ByVal text As String)
        If Not String.IsNullOrEmpty(text) Then Paragraph(text)
    End Sub

    Public Sub ParagraphEnd()
        myStringBuilder.Append("</p>")
        Me.NewLine()
    End Sub

    ''' <summary>
    ''' Writes a bare break with no source newline, unlike the breaks that Text produces.
    ''' </summary>
    Public Sub LineBreak()
        myStringBuilder.Append("<br />")
    End Sub

    Public Sub HorizontalLine()
        HorizontalLine(Nothing)
    End Sub

    ''' <summary>
    ''' The attributes string is inserted raw between "&lt;hr " and "/&gt;", so it must already be
    ''' valid attribute markup.
    ''' </summary>
    Public Sub HorizontalLine(ByVal attributes As String)
        myStringBuilder.Append("<hr ")
        If Not String.IsNullOrEmpty(attributes) Then myStringBuilder.Append(attributes)
        myStringBuilder.Append("/>")
    End Sub

    ''' <summary>
    ''' Writes one paragraph with a link for each distinct upper-cased first letter of the names. It
    ''' then pushes a record for the prefix, so later FirstLetterBookmark calls create the matching
    ''' anchors.
    ''' </summary>
    Public Sub FirstLetterLinkList(ByVal linkPrefix As String, ByVal names As IEnumerable(Of String))
        If String.IsNullOrEmpty(linkPrefix) Then Throw New ArgumentNullException("linkPrefix")

        If names IsNot Nothing Then
            ' Drops empty names and names that start with a space or punctuation, because their
            ' first character cannot form an anchor; the rest are sorted so the letters come out
            ' in order.
            Dim sortedNames =
                From name In names
                Where Not String.IsNullOrEmpty(name) AndAlso Char.IsLetterOrDigit(name.Chars(0))
                Order By name
            ' With no usable names no paragraph is written at all, but the record below is still
            ' pushed and must still be popped.
            If sortedNames.FirstOrDefault() IsNot Nothing Then
                ParagraphBegin()
                Dim letter As Char? = Nothing
                For Each name As String In sortedNames
                    Dim nextChar As Char = Char.ToUpper(name.Chars(0))
                    ' The comparison uses the upper-cased letter, so "apple" and "Avocado" share
                    ' one link. For names "apple", "Avocado" and "banana" with prefix "L", the
                    ' output is links to #LA and #LB separated by " - ".
                    If Not letter.HasValue OrElse nextChar <> letter.Value Then
                        If letter.HasValue Then Text(" - ")
                        BookmarkLink(linkPrefix & CStr(nextChar), CStr(nextChar))
                        letter = nextChar
                    End If
                Next name
                ParagraphEnd()
            End If
        End If

        ' The record is pushed even when names is Nothing or empty, so every call needs a matching
        ' FirstLetterLinksFinished.
        myFirstLetterTableOfContentsInfos.Push(New FirstLetterTableOfContentsInfo(linkPrefix))
    End Sub

    ''' <summary>
    ''' Meant to be called for each entry in the same sorted order as the link list. It writes an
    ''' anchor only when the first letter differs from the last one recorded on the top stack entry.
    ''' </summary>
    Public Sub FirstLetterBookmark(ByVal name As String)
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        If myFirstLetterTableOfContentsInfos.Count = 0 Then Throw New InvalidOperationException("FirstLetterBookmark can only be called after FirstLetterLinkList.")

        ' Upper-casing here matches FirstLetterLinkList, so the anchor name equals the link
        ' target; for example, prefix "L" and name "delta" give anchor LD.
        Dim nextChar As Char = Char.ToUpper(name.Chars(0))
        With myFirstLetterTableOfContentsInfos.Peek()
            ' Names that start with something other than a letter or digit get no anchor, matching
            ' their absence from the link list.
            If Char.IsLetterOrDigit(nextChar) _
                    AndAlso (Not .FirstLetter.HasValue OrElse .FirstLetter.Value <> nextChar) Then
                Bookmark(.LinkPrefix & CStr(nextChar))
                .FirstLetter = nextChar
            End If
        End With
    End Sub

    Public Sub FirstLetterLinksFinished()
        If myFirstLetterTableOfContentsInfos.Count = 0 Then Throw New InvalidOperationException("FirstLetterLinksFinished can only be called after FirstLetterLinkList.")

        ' Pops only the innermost record, so nested indexes must be finished in the reverse order
        ' of starting.
        myFirstLetterTableOfContentsInfos.Pop()
    End Sub

    Public Sub ListBegin()
        myStringBuilder.Append("<ul>")
    End Sub

    Public Sub ListEntryBegin()
        myStringBuilder.Append("<li>")
    End Sub

    Public Sub ListEntry(ByVal text As String)
        If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
        ListEntryBegin()
        Me.Text(text)
        ListEntryEnd()
    End Sub

    Public Sub ListEntryEnd()
        myStringBuilder.Append("</li>")
        Me.NewLine()
    End Sub

    Public Sub ListEnd()
        myStringBuilder.Append("</ul>")
        Me.NewLine()
    End Sub

    ''' <summary>
    ''' Encodes the text and turns each line break into &lt;br /&gt; plus a source newline. With
    ''' fixedBlanks, every space becomes a non-breaking space so runs of blanks keep their width.
    ''' </summary>
    Public Sub Text(ByVal value As String, ByVal fixedBlanks As Boolean)
        If value Is Nothing Then Throw New ArgumentNullException("value")
        'textbox ascii char 13 erzeugt ein return an der line.html autsrtben
        Dim firstLine As Boolean = True
        ' CRLF is collapsed first so it yields one break rather than two; then any lone LF becomes
        ' CR and the text is split on CR. For "a", CRLF, "b" the output is "a<br />", a newline,
        ' then "b".
        For Each line As String In value.Replace(ControlChars.CrLf, CStr(ControlChars.Cr)).Replace(ControlChars.Lf, ControlChars.Cr).Split(ControlChars.Cr)
            If firstLine Then
                firstLine = False
            Else
                myStringBuilder.Append("<br />")
                NewLine()
            End If
            Dim html As String = HttpUtility.HtmlEncode(line)
            ' Done after encoding so the ampersand of "&nbsp;" is not encoded again.
            If fixedBlanks Then html = html.Replace(" ", "&nbsp;")
            myStringBuilder.Append(html)
        Next line
    End Sub

    ''' <summary>
    ''' Formatting uses the current culture because no provider is passed; the result is then
    ''' encoded like any other text.
    ''' </summary>
    Public Sub Text(ByVal format As String, ByVal ParamArray args() As Object)
        Text(String.Format(format, args))
    End Sub

    Public Sub Text(ByVal value As String)
        Text(value, False)
    End Sub

    Public Sub CodeBegin()
        myStringBuilder.Append("<p><code>")
    End Sub

    ''' <summary>
    ''' Uses fixed blanks so indentation survives, and each line break inside the code becomes
    ''' &lt;br /&gt;.
    ''' </summary>
    Public Sub Code(ByVal codeText As String)
        CodeBegin()
        Text(codeText, True)
        CodeEnd()
    End Sub

    Public Sub CodeEnd()
        myStringBuilder.Append("</code></p>")
        Me.NewLine()
    End Sub

    ''' <summary>
    ''' Tag names are written in lower case, and no attributes can be given; the name itself is not
    ''' encoded.
    ''' </summary>
    <SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase")> _
    Public Sub BeginTag(ByVal tag As String)
        If String.IsNullOrEmpty(tag) Then Throw New ArgumentNullException("tag")
        With myStringBuilder
            .Append("<"c)
            .Append(tag.ToLower(CultureInfo.InvariantCulture))
            .Append(">"c)
        End With
    End Sub

    <SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase")> _
    Public Sub EndTag(ByVal tag As String)
        If String.IsNullOrEmpty(tag) Then Throw New ArgumentNullException("tag")
        With myStringBuilder
            .Append("</")
            .Append(tag.ToLower(CultureInfo.InvariantCulture))
            .Append(">"c)
        End With
    End Sub

    Public Sub TableBegin()
        ' The markup asks for a one-pixel border, while the standard styles turn table borders off
        ' and draw only the bottom edge of each cell.
        myStringBuilder.Append("<table border=""1"">")
    End Sub

    Public Sub TableRowBegin()
        myStringBuilder.Append("<tr>")
    End Sub

    Public Sub TableCellBegin()
        myStringBuilder.Append("<td valign=""top"">")
    End Sub

    Public Sub TableCellEnd()
        myStringBuilder.Append("</td>")
    End Sub

    ''' <summary>
    ''' Unlike most one-shot methods, this accepts an empty string, so a blank cell still produces a
    ''' td pair.
    ''' </summary>
    Public Sub TableCell(ByVal text As String)
        If text Is Nothing Then Throw New ArgumentNullException("text")
        TableCellBegin()
        Me.Text(text)
        TableCellEnd()
    End Sub

    Public Sub TableRowEnd()
        myStringBuilder.Append("</tr>")
        Me.NewLine()
    End Sub

    Public Sub TableEnd()
        myStringBuilder.Append("</table>")
        Me.NewLine()
    End Sub

    ''' <summary>
    ''' The URI text goes into the href exactly as it is, while the link text is encoded.
    ''' </summary>
    Public Sub Link(ByVal uri As Uri, ByVal text As String)
        If uri Is Nothing Then Throw New ArgumentNullException("uri")
        If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
        With myStringBuilder
            .Append("<a href=""")
            .Append(uri.ToString())
            .Append(""">")
            Me.Text(text)
            .Append("</a>")
        End With
    End Sub

    Public Sub Link(ByVal uri As Uri)
        Link(uri, uri.ToString())
    End Sub


    Public Sub BookmarkLinkBegin(ByVal href As String)
        If String.IsNullOrEmpty(href) Then Throw New ArgumentNullException("href")
        ' This method writes the # itself, so a leading # from the caller would double it.
        If href.Chars(0) = "#"c Then Throw New ArgumentException("href must not begin with a # sign.")
        With myStringBuilder
            .Append("<a href=""#")
            .Append(href)
            .Append(""">")
        End With
    End Sub

    ''' <summary>
    ''' Links to another page and adds #bookmark only when a bookmark is given; without one, the
    ''' link points at the href target alone.
    ''' </summary>
    Public Sub BookmarkExternalLinkBegin(ByVal href As String, ByVal bookmark As String)
        If String.IsNullOrEmpty(href) Then Throw New ArgumentNullException("href")
        If href.Chars(0) = "#"c Then Throw New ArgumentException("href must not begin with a # sign.")
        If Not String.IsNullOrEmpty(bookmark) AndAlso bookmark.Chars(0) = "#"c Then Throw New ArgumentException("bookmark must not begin with a # sign.")
        With myStringBuilder
            .Append("<a href=""")
            .Append(href)
            If Not String.IsNullOrEmpty(bookmark) Then
                .Append("#")
                .Append(bookmark)
            End If
            .Append(""">")
        End With
    End Sub

    Public Sub BookmarkLink(ByVal href As String, ByVal text As String)
        BookmarkLinkBegin(href)
        Me.Text(text)
        Me.BookmarkLinkEnd()
    End Sub

    Public Sub BookmarkExternalLink(ByVal href As String, ByVal text As String, ByVal bookmark As String)
        BookmarkExternalLinkBegin(href, bookmark)
        Me.Text(text)
        Me.BookmarkLinkEnd()
    End Sub

    ''' <summary>
    ''' Wraps a bookmark link in its own list item, so the call belongs between ListBegin and
    ''' ListEnd.
    ''' </summary>
    Public Sub BookmarkLinkListEntry(ByVal href As String, ByVal text As String)
        ListEntryBegin()
        BookmarkLinkBegin(href)
        Me.Text(text)
        Me.BookmarkLinkEnd()
        ListEntryEnd()
    End Sub

    ''' <summary>
    ''' textAfterLink follows the closing anchor inside the same list item; Nothing makes Text
    ''' throw.
    ''' </summary>
    Public Sub BookmarkLinkListEntry(ByVal href As String, ByVal text As String, ByVal textAfterLink As String)
        ListEntryBegin()
        BookmarkLinkBegin(href)
        Me.Text(text)
        Me.BookmarkLinkEnd()
        Me.Text(textAfterLink)
        ListEntryEnd()
    End Sub

    Public Sub BookmarkExternalLinkListEntry(ByVal href As String, ByVal text As String, ByVal bookmark As String)
        ListEntryBegin()
        BookmarkExternalLinkBegin(href, bookmark)
        Me.Text(text)
        Me.BookmarkLinkEnd()
        ListEntryEnd()
    End Sub

    Public Sub BookmarkLinkEnd()
        myStringBuilder.Append("</a>")
    End Sub

    ''' <summary>
    ''' Writes an empty named anchor for BookmarkLink and FirstLetterLinkList targets to point at;
    ''' the name must equal the link href without its #.
    ''' </summary>
    Public Sub Bookmark(ByVal name As String)
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        If name.Chars(0) = "#"c Then Throw New ArgumentException("name must not begin with a # sign.")
        With myStringBuilder
            .Append("<a name=""")
            .Append(name)
            .Append(""" />")
        End With
    End Sub

    ''' <summary>
    ''' Closes body and html only when the constructor opened them.
    ''' </summary>
    Public Sub Finish()
        If myUseTitle Then myStringBuilder.Append("</body></html>")
    End Sub

    ''' <summary>
    ''' Can be read at any time and returns everything appended so far, so Finish should come first
    ''' for a complete page.
    ''' </summary>
    Public Function GetHtml() As String
        Return myStringBuilder.ToString()
    End Function

    Public Sub SettingListEntry(ByVal text As String)
        ListEntry(text)
    End Sub

    Public Sub SettingListEntry(ByVal name As String, ByVal value As String)
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        If value Is Nothing Then Throw New ArgumentNullException("value")
        ' The value is wrapped in quotes as it is, so an empty string shows as name = "".
        ListEntry(name & " = """ & value & """")
    End Sub

    Public Sub SettingListEntry(ByVal name As String, ByVal value As String, ByVal href As String)
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        If value Is Nothing Then Throw New ArgumentNullException("value")
        If String.IsNullOrEmpty(href) Then Throw New ArgumentNullException("href")
        ListEntryBegin()
        Text(name)
        Text(" = ")
        BookmarkLink(href, value)
        Me.ListEntryEnd()
    End Sub

    ''' <summary>
    ''' Nothing is written as "name is empty"; otherwise the value's ToString is used, without
    ''' quotes.
    ''' </summary>
    Public Sub SettingListEntry(ByVal name As String, ByVal value As Object)
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")
        If value Is Nothing Then ListEntry(name & " is empty") Else ListEntry(name & " = " & value.ToString())
    End Sub

    ''' <summary>
    ''' mapName ties the image to a BeginMap call with the same name through usemap="#name".
    ''' </summary>
    Public Sub Image(ByVal source As String, ByVal mapName As String)
        If String.IsNullOrEmpty(source) Then Throw New ArgumentNullException("source")

        myStringBuilder.Append("<img src=""")
        myStringBuilder.Append(source)
        myStringBuilder.Append("""")
        If Not String.IsNullOrEmpty(mapName) Then
            myStringBuilder.Append(" usemap=""#")
            myStringBuilder.Append(mapName)
            myStringBuilder.Append("""")
        End If
        myStringBuilder.Append(" border=""0"" />")
    End Sub

    Public Sub BeginMap(ByVal mapName As String)
        If String.IsNullOrEmpty(mapName) Then Throw New ArgumentNullException("mapName")
        myStringBuilder.Append("<map name=""")
        myStringBuilder.Append(mapName)
        myStringBuilder.Append(""">")
    End Sub

    Public Sub EndMap()
        myStringBuilder.Append("</map>")
    End Sub

    ''' <summary>
    ''' The coordinates must satisfy 0 &lt;= left &lt;= right and 0 &lt;= top &lt;= bottom. The
    ''' encoded text fills both alt and title, which is why format slot 5 appears twice.
    ''' </summary>
    Public Sub MapAreaRectangle(ByVal href As String, ByVal text As String, ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
        If String.IsNullOrEmpty(href) Then Throw New ArgumentNullException("href")
        If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
        If left < 0 Then Throw New ArgumentOutOfRangeException("left")
        If top < 0 Then Throw New ArgumentOutOfRangeException("top")
        If right < left Then Throw New ArgumentOutOfRangeException("right")
        If bottom < top Then Throw New ArgumentOutOfRangeException("bottom")

        myStringBuilder.Append(String.Format(CultureInfo.InvariantCulture, "<area shape=""rect"" coords=""{0},{1},{2},{3}"" href=""{4}"" alt=""{5}"" title=""{5}"" />", left, top, right, bottom, href, HttpUtility.HtmlEncode(text)))
    End Sub

    ''' <summary>
    ''' A polygon needs at least three points. They are written flat as x,y pairs, so (0,0), (10,0)
    ''' and (5,8) become coords "0,0,10,0,5,8".
    ''' </summary>
    Public Sub MapAreaPolygon(ByVal href As String, ByVal text As String, ByVal ParamArray points() As Point)
        If String.IsNullOrEmpty(href) Then Throw New ArgumentNullException("href")
        If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException("text")
        If points Is Nothing OrElse points.Length < 3 Then Throw New ArgumentException("At least 3 points must be given.")

        Dim isFirst As Boolean = True
        myStringBuilder.Append("<area shape=""poly"" coords=""")
        For Each areaPoint As Point In points
            ' The comma between pairs goes before every point except the first, so no trailing
            ' comma is left.
            If isFirst Then isFirst = False Else myStringBuilder.Append(","c)
            myStringBuilder.Append(areaPoint.X.ToString(CultureInfo.InvariantCulture))
            myStringBuilder.Append(","c)
            myStringBuilder.Append(areaPoint.Y.ToString(CultureInfo.InvariantCulture))
        Next areaPoint
        myStringBuilder.Append(String.Format(CultureInfo.InvariantCulture, """ href=""{0}"" alt=""{1}"" title=""{1}"" />", href, HttpUtility.HtmlEncode(text)))
    End Sub

    ''' <summary>
    ''' Appends raw markup without encoding, for content that the other methods cannot produce.
    ''' </summary>
    Public Sub WriteHtml(ByVal html As String)
        myStringBuilder.Append(html)
    End Sub

    ''' <summary>
    ''' Picks the singular label only for exactly one; zero takes the plural, so 0 gives "0 files"
    ''' and 1 gives "1 file". N0 adds group separators for the current culture, such as "1,234
    ''' files" in English.
    ''' </summary>
    Public Shared Function FormatPluralNumber(ByVal number As Integer, ByVal singularLabel As String, ByVal pluralLabel As String) As String
        If number < 0 Then Throw New ArgumentOutOfRangeException("number")
        If singularLabel Is Nothing Then Throw New ArgumentNullException("singularLabel")
        If pluralLabel Is Nothing Then Throw New ArgumentNullException("pluralLabel")
        If number = 1 Then Return number.ToString("N0") & " " & singularLabel Else Return number.ToString("N0") & " " & pluralLabel
    End Function

    ''' <summary>
    ''' Holds the state of one index: the link prefix, fixed at creation, and the last letter that
    ''' got an anchor. The letter starts empty, so the first name always gets an anchor.
    ''' </summary>
    Private Class FirstLetterTableOfContentsInfo
        Friend Sub New(ByVal linkPrefix As String)
            MyBase.New()
            If String.IsNullOrEmpty(linkPrefix) Then Throw New ArgumentNullException("linkPrefix")
            myLinkPrefix = linkPrefix
        End Sub

        Private myLinkPrefix As String

        Friend Property FirstLetter() As Char?

        Friend ReadOnly Property LinkPrefix() As String
            Get
                Return myLinkPrefix
            End Get
        End Property
    End Class
End Class
