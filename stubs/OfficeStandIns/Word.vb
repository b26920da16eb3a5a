' STAND-IN for the host program Word (not rebuilt). GetObject(, "Word.Application") looks for
' WordApplication by its ProgId. Only the members that 009 MicrosoftWordTextTyper and 008
' MicrosoftWordDocumentFiller call; the typed text is kept in Selection.Text, and a document is plain
' text in memory, where a test can read it. It reads no file: opening a document that is open already
' gives that document, as Word does, and a new one starts empty. A document has one story and one
' section, and no bookmarks, form fields, content controls, headers or footers; its shapes are those that a
' caller adds to its Range's ShapeRange.

Imports System.Runtime.InteropServices

<ProgId("Word.Application")> _
Public Class WordApplication
    Public ReadOnly Property Selection As New WordSelection
    Public Property Visible As Boolean
    Public ReadOnly Property Documents As New WordDocuments(Me)

    Public Sub Activate()
    End Sub
End Class

Public Class WordSelection
    Private myText As New System.Text.StringBuilder

    Public Sub TypeText(ByVal text As String)
        myText.Append(text)
    End Sub

    Public ReadOnly Property Text As String
        Get
            Return myText.ToString()
        End Get
    End Property
End Class

Public Class WordDocuments
    Inherits List(Of WordDocument)

    Private ReadOnly myApplication As WordApplication

    Public Sub New(ByVal application As WordApplication)
        myApplication = application
    End Sub

    Public Function Open(ByVal FileName As String, Optional ByVal [ReadOnly] As Object = Nothing) As WordDocument
        Dim document As WordDocument = Find(Function(opened) String.Equals(opened.FullName, FileName, StringComparison.OrdinalIgnoreCase))
        If document Is Nothing Then
            document = New WordDocument(myApplication, FileName)
            Add(document)
        End If
        Return document
    End Function
End Class

Public Class WordDocument
    Friend ReadOnly Content As New System.Text.StringBuilder
    Friend ReadOnly Shapes As New List(Of Object)

    Public Sub New(ByVal application As WordApplication, ByVal fullName As String)
        Me.Application = application
        Me.FullName = fullName
    End Sub

    Public ReadOnly Property Application As WordApplication
    Public ReadOnly Property FullName As String
    Public ReadOnly Property FormFields As New List(Of Object)
    Public ReadOnly Property ContentControls As New List(Of Object)

    ''' <summary>The whole text.</summary>
    Public ReadOnly Property Range As WordRange
        Get
            Return New WordRange(Me, 0, Content.Length)
        End Get
    End Property

    Public ReadOnly Property StoryRanges As WordRange()
        Get
            Return {Range}
        End Get
    End Property
End Class

Public Class WordSection
    Public Sub New(ByVal range As WordRange)
        Me.Range = range
    End Sub

    Public ReadOnly Property Range As WordRange
    Public ReadOnly Property Headers As New List(Of WordSection)
    Public ReadOnly Property Footers As New List(Of WordSection)
End Class

''' <summary>A stretch of a document's text, from Start to End.</summary>
Public Class WordRange
    Private ReadOnly myDocument As WordDocument

    Public Sub New(ByVal document As WordDocument, ByVal start As Integer, ByVal [end] As Integer)
        myDocument = document
        Me.Start = start
        Me.End = [end]
        Find = New WordFind(Me)
    End Sub

    Public Property Start As Integer
    Public Property [End] As Integer
    Public ReadOnly Property Find As WordFind
    Public ReadOnly Property Bookmarks As New List(Of Object)

    ''' <summary>The shapes of the whole document, as the one story anchors them all.</summary>
    Public ReadOnly Property ShapeRange As List(Of Object)
        Get
            Return myDocument.Shapes
        End Get
    End Property

    Friend ReadOnly Property Document As WordDocument
        Get
            Return myDocument
        End Get
    End Property

    ''' <summary>Setting it replaces the stretch, which then holds the new text.</summary>
    Public Property Text As String
        Get
            Return myDocument.Content.ToString(Start, [End] - Start)
        End Get
        Set(ByVal value As String)
            myDocument.Content.Remove(Start, [End] - Start).Insert(Start, value)
            [End] = Start + value.Length
        End Set
    End Property

    Public ReadOnly Property Duplicate As WordRange
        Get
            Return New WordRange(myDocument, Start, [End])
        End Get
    End Property

    Public ReadOnly Property Sections As WordSection()
        Get
            Return {New WordSection(Duplicate)}
        End Get
    End Property

    ''' <summary>0 (wdCollapseEnd) moves the start to the end, 1 (wdCollapseStart) the end to the start.</summary>
    Public Sub Collapse(ByVal direction As Integer)
        If direction = 0 Then Start = [End] Else [End] = Start
    End Sub
End Class

''' <summary>Finds text forward from a range, with Word's wildcards [!...] (none of) and @ (one or more).</summary>
Public Class WordFind
    Private ReadOnly myRange As WordRange

    Public Sub New(ByVal range As WordRange)
        myRange = range
    End Sub

    Public Property Text As String = String.Empty
    Public Property Forward As Boolean = True
    Public Property Wrap As Integer
    Public Property MatchWildcards As Boolean

    Public Sub ClearAllFuzzyOptions()
    End Sub

    Public Sub ClearFormatting()
    End Sub

    ''' <summary>On a find, the range becomes the text found.</summary>
    Public Function Execute() As Boolean
        Dim pattern As String = If(MatchWildcards, Text.Replace("[!", "[^").Replace("@", "+"), System.Text.RegularExpressions.Regex.Escape(Text))
        Dim found = New System.Text.RegularExpressions.Regex(pattern).Match(myRange.Document.Content.ToString(), myRange.Start)
        If Not found.Success Then Return False
        myRange.Start = found.Index
        myRange.End = found.Index + found.Length
        Return True
    End Function
End Class
