' STAND-IN for the host program Excel (not rebuilt). CreateObject("Excel.Application") finds
' ExcelApplication by its ProgId. Only the members that 009 ExcelHelper and 008
' MicrosoftExcelDocumentFiller call; workbooks and their cells are kept in memory, where a test can
' read them. It reads and writes no file: opening a workbook that is open already gives that workbook, as Excel
' does, and a new one starts empty.

Imports System.Runtime.InteropServices

<ProgId("Excel.Application")> _
Public Class ExcelApplication
    Public Property DisplayAlerts As Boolean = True
    Public Property Visible As Boolean
    Public ReadOnly Property Workbooks As New ExcelWorkbooks

    ''' <summary>
    ''' Does nothing, whereas Excel's Quit closes the application.
    ''' </summary>
    Public Sub Quit()
    End Sub
End Class

Public Class ExcelWorkbooks
    Inherits List(Of ExcelWorkbook)

    Public Overloads Function Add() As ExcelWorkbook
        Dim book As New ExcelWorkbook(String.Empty)
        MyBase.Add(book)
        Return book
    End Function

    Public Function Open(ByVal fileName As String, Optional ByVal updateLinks As Object = Nothing, Optional ByVal [readOnly] As Object = Nothing) As ExcelWorkbook
        Dim book As ExcelWorkbook = Find(Function(opened) String.Equals(opened.FullName, fileName, StringComparison.OrdinalIgnoreCase))
        If book IsNot Nothing Then Return book
        book = New ExcelWorkbook(fileName)
        MyBase.Add(book)
        Return book
    End Function
End Class

Public Class ExcelWorkbook
    Public Sub New(ByVal fullName As String)
        Me.FullName = fullName
        Worksheets.Add(New ExcelWorksheet("Sheet1"))
    End Sub

    Public ReadOnly Property FullName As String
    Public ReadOnly Property Worksheets As New ExcelWorksheets
    Public ReadOnly Property Sheets As ExcelWorksheets
        Get
            Return Worksheets
        End Get
    End Property
    Public ReadOnly Property Names As New List(Of ExcelName)
    Public ReadOnly Property Windows As New ExcelWindows

    Public Sub Activate()
    End Sub

    Public Sub Save()
    End Sub

    ''' <summary>
    ''' Keeps the workbook in Workbooks and ignores saveChanges, whereas Excel's Close removes the
    ''' workbook from the collection.
    ''' </summary>
    Public Sub Close(ByVal saveChanges As Object)
    End Sub
End Class

Public Class ExcelWorksheets
    Inherits List(Of ExcelWorksheet)

    ''' <summary>1-based, as in Excel.</summary>
    Public Overloads Function Item(ByVal index As Integer) As ExcelWorksheet
        Return Me(index - 1)
    End Function
End Class

Public Class ExcelWorksheet
    Public Sub New(ByVal name As String)
        Me.Name = name
    End Sub

    Public Property Name As String
    Public ReadOnly Property Cells As New ExcelCells
    Public ReadOnly Property PageSetup As New ExcelPageSetup

    Public ReadOnly Property UsedRange As ExcelUsedRange
        Get
            Return New ExcelUsedRange(Cells)
        End Get
    End Property
End Class

Public Class ExcelCells
    Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), ExcelRange)

    ''' <summary>Get gives the cell; Set assigns the cell's value.</summary>
    Default Public Property Item(ByVal row As Integer, ByVal column As Integer) As Object
        Get
            Dim key As Tuple(Of Integer, Integer) = Tuple.Create(row, column)
            If Not Values.ContainsKey(key) Then Values(key) = New ExcelRange(row, column)
            Return Values(key)
        End Get
        Set(ByVal value As Object)
            CType(Item(row, column), ExcelRange).Value = value
        End Set
    End Property

    ''' <summary>
    ''' The first cell after <paramref name="after"/> (by rows, wrapping round) whose formula holds
    ''' <paramref name="what"/>, or Nothing; LookAt 2 (xlPart) and SearchOrder 1 (xlByRows) only.
    ''' </summary>
    Public Function Find(ByVal What As String, Optional ByVal After As ExcelRange = Nothing, Optional ByVal LookAt As Object = Nothing, Optional ByVal SearchOrder As Object = Nothing, Optional ByVal MatchCase As Boolean = False, Optional ByVal SearchFormat As Object = Nothing) As ExcelRange
        mySearch = What
        Dim found = Values.Values.Where(Function(cell) cell.Formula.IndexOf(What, If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)) >= 0).
            OrderBy(Function(cell) cell.Row).ThenBy(Function(cell) cell.Column).ToList()
        If found.Count = 0 Then Return Nothing
        ' With no After, this returns the first match by rows even when it is at A1. Excel starts
        ' after the top-left cell, so a match there comes last.
        If After Is Nothing Then Return found(0)
        Return If(found.FirstOrDefault(Function(cell) cell.Row > After.Row OrElse cell.Row = After.Row AndAlso cell.Column > After.Column), found(0))
    End Function

    Private mySearch As String

    Public Function FindNext(ByVal After As ExcelRange) As ExcelRange
        Return Find(mySearch, After)
    End Function
End Class

Public Class ExcelRange
    Public Sub New()
    End Sub

    Public Sub New(ByVal row As Integer, ByVal column As Integer)
        Me.Row = row
        Me.Column = column
    End Sub

    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Column As Integer
    Public Property Value As Object

    ''' <summary>A formula is kept as the cell's value.</summary>
    Public Property Formula As String
        Get
            Return If(Value Is Nothing, String.Empty, Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture))
        End Get
        Set(ByVal value As String)
            Me.Value = value
        End Set
    End Property

    Public ReadOnly Property Address As String
        Get
            ' The column letter is a single character, so only columns 1 to 26 come out as Excel
            ' writes them, while Excel goes on with AA.
            Return "$" & ChrW(AscW("A"c) + Column - 1) & "$" & Row
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return 1
        End Get
    End Property
End Class

Public Class ExcelName
    Public Sub New(ByVal name As String, ByVal refersToRange As ExcelRange)
        Me.Name = name
        Me.RefersToRange = refersToRange
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property RefersToRange As ExcelRange
End Class

Public Class ExcelPageSetup
    Public Property LeftHeader As String = String.Empty
    Public Property CenterHeader As String = String.Empty
    Public Property RightHeader As String = String.Empty
End Class

Public Class ExcelWindows
    Private ReadOnly myWindow As New ExcelWindow

    ''' <summary>1-based, as in Excel; a workbook here has one window.</summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As ExcelWindow
        Get
            If index <> 1 Then Throw New ArgumentOutOfRangeException("index")
            Return myWindow
        End Get
    End Property
End Class

Public Class ExcelWindow
    Public Property Visible As Boolean
End Class

Public Class ExcelUsedRange
    Public Sub New(ByVal cells As ExcelCells)
        Dim used = cells.Values.Where(Function(pair) pair.Value.Value IsNot Nothing).Select(Function(pair) pair.Key).ToList()
        ' Counts rows and columns from 1 to the highest used ones, whereas Excel's used range
        ' begins at the first used row and column.
        Rows = New ExcelCount(If(used.Count = 0, 1, used.Max(Function(key) key.Item1)))
        Columns = New ExcelCount(If(used.Count = 0, 1, used.Max(Function(key) key.Item2)))
    End Sub

    Public ReadOnly Property Rows As ExcelCount
    Public ReadOnly Property Columns As ExcelCount
End Class

Public Class ExcelCount
    Public Sub New(ByVal count As Integer)
        Me.Count = count
    End Sub

    Public ReadOnly Property Count As Integer
End Class
