' STAND-IN for the host program Excel (not rebuilt). CreateObject("Excel.Application") finds
' ExcelApplication by its ProgId. Only the members that 009 ExcelHelper calls; workbooks and
' their cells are kept in memory, where a test can read them.

Imports System.Runtime.InteropServices

<ProgId("Excel.Application")> _
Public Class ExcelApplication
    Public Property DisplayAlerts As Boolean = True
    Public Property Visible As Boolean
    Public ReadOnly Property Workbooks As New ExcelWorkbooks
    Public Property HasQuit As Boolean

    Public Sub Quit()
        HasQuit = True
    End Sub
End Class

Public Class ExcelWorkbooks
    Inherits List(Of ExcelWorkbook)

    Public Overloads Function Add() As ExcelWorkbook
        Dim book As New ExcelWorkbook(String.Empty)
        MyBase.Add(book)
        Return book
    End Function

    Public Function Open(ByVal fileName As String, ByVal updateLinks As Object, ByVal [readOnly] As Object) As ExcelWorkbook
        Dim book As New ExcelWorkbook(fileName)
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
    Public Property SaveCount As Integer
    Public Property IsClosed As Boolean

    Public Sub Save()
        SaveCount += 1
    End Sub

    Public Sub Close(ByVal saveChanges As Object)
        If CBool(saveChanges) Then Save()
        IsClosed = True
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
            If Not Values.ContainsKey(key) Then Values(key) = New ExcelRange
            Return Values(key)
        End Get
        Set(ByVal value As Object)
            CType(Item(row, column), ExcelRange).Value = value
        End Set
    End Property
End Class

Public Class ExcelRange
    Public Property Value As Object

    Public ReadOnly Property Formula As String
        Get
            Return If(Value Is Nothing, String.Empty, Convert.ToString(Value, Globalization.CultureInfo.InvariantCulture))
        End Get
    End Property
End Class

Public Class ExcelUsedRange
    Public Sub New(ByVal cells As ExcelCells)
        Dim used = cells.Values.Where(Function(pair) pair.Value.Value IsNot Nothing).Select(Function(pair) pair.Key).ToList()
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
