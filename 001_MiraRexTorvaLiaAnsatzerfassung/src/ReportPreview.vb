Imports System.Drawing.Printing
Imports System.Globalization

''' <summary>
''' Print preview of the rows that the entry screen shows: Haushaltsstelle, Bezeichnung and the
''' amounts of the four years from Startjahr, landscape, as many pages as the rows need. Subtotal
''' rows are printed bold.
''' </summary>
Public Class ReportPreview
    Inherits PrintPreviewDialog

    ''' <summary>
    ''' Amount columns in printed order, with column 0 belonging to Startjahr. Their count (6) sizes
    ''' the cell and width arrays to 8 entries: two text columns plus the six amounts.
    ''' </summary>
    Private Shared ReadOnly AmountColumns() As String = {"Ansatz0", "Ergebnis0", "Ansatz1", "Ergebnis1", "Ansatz2", "Ansatz3"}

    Private ReadOnly myStore As Store
    Private ReadOnly myView As DataView
    Private WithEvents myDocument As New PrintDocument
    ''' <summary>
    ''' Index into myView of the next row to print. It carries over between PrintPage calls, so each
    ''' page continues where the previous one stopped.
    ''' </summary>
    Private myNextRowIndex As Integer

    Public Sub New(ByVal store As Store, ByVal view As DataView)
        If store Is Nothing Then Throw New ArgumentNullException("store")
        If view Is Nothing Then Throw New ArgumentNullException("view")
        myStore = store
        myView = view
        myDocument.DocumentName = "Ansatzerfassung " & store.RechtstraegerBezeichnung
        myDocument.DefaultPageSettings.Landscape = True
        Me.Document = myDocument
        Me.WindowState = FormWindowState.Maximized
    End Sub

    Private Sub myDocument_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles myDocument.BeginPrint
        ' Reset for every print run, so printing again after the preview starts again at the first
        ' row.
        myNextRowIndex = 0
    End Sub

    Private Function GetHeaders() As String()
        ' With Startjahr 2026 the amount headers run "Ansatz 2026", "Ergebnis 2026", "Ansatz
        ' 2027", "Ergebnis 2027", "Ansatz 2028", "Ansatz 2029", matching the order of
        ' AmountColumns.
        Dim year As Integer = myStore.Startjahr
        Return New String() {"Haushaltsstelle", "Bezeichnung", _
            "Ansatz " & year.ToString(CultureInfo.CurrentCulture), "Ergebnis " & year.ToString(CultureInfo.CurrentCulture), _
            "Ansatz " & (year + 1).ToString(CultureInfo.CurrentCulture), "Ergebnis " & (year + 1).ToString(CultureInfo.CurrentCulture), _
            "Ansatz " & (year + 2).ToString(CultureInfo.CurrentCulture), "Ansatz " & (year + 3).ToString(CultureInfo.CurrentCulture)}
    End Function

    Private Shared Function GetCells(ByVal row As DataRow) As String()
        ' Upper bound AmountColumns.Length + 1 gives 8 cells. A DBNull amount leaves its cell
        ' Nothing, which prints as an empty cell. "N0" prints whole numbers with group separators,
        ' so 75000.4 prints as "75.000" under a German culture.
        Dim cells(AmountColumns.Length + 1) As String
        cells(0) = row("HaushaltsstelleNummer").ToString()
        cells(1) = row("HaushaltsstelleBezeichnung").ToString()
        For index As Integer = 0 To AmountColumns.Length - 1
            Dim value As Object = row(AmountColumns(index))
            If Not Convert.IsDBNull(value) Then cells(index + 2) = CDec(value).ToString("N0", CultureInfo.CurrentCulture)
        Next
        Return cells
    End Function

    Private Sub myDocument_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles myDocument.PrintPage
        Dim bounds As Rectangle = e.MarginBounds
        ' Haushaltsstelle and Bezeichnung take 18 and 30 per cent of the width, the amounts share the rest.
        Dim widths(AmountColumns.Length + 1) As Single
        ' The shares add up to the full width: 0.18 + 0.30 + 6 × (0.52 / 6) = 1. For a width of
        ' 1000 this gives 180, 300 and about 86.7 for each amount.
        widths(0) = bounds.Width * 0.18F
        widths(1) = bounds.Width * 0.3F
        For index As Integer = 2 To widths.Length - 1
            widths(index) = bounds.Width * 0.52F / AmountColumns.Length
        Next

        Using font As New Font("Arial", 8), boldFont As New Font("Arial", 8, FontStyle.Bold), titleFont As New Font("Arial", 12, FontStyle.Bold)
            ' Every page repeats the title, the Planvariante line and the column headers before
            ' its rows.
            Dim y As Single = bounds.Top
            e.Graphics.DrawString("Ansatzerfassung " & myStore.RechtstraegerBezeichnung, titleFont, Brushes.Black, bounds.Left, y)
            y += titleFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(myStore.Planvariante01Bezeichnung & " / " & myStore.Planvariante23Bezeichnung, font, Brushes.Black, bounds.Left, y)
            y += font.GetHeight(e.Graphics) * 2
            y = PrintLine(e.Graphics, GetHeaders(), boldFont, widths, bounds.Left, y)
            e.Graphics.DrawLine(Pens.Black, bounds.Left, y, bounds.Right, y)

            ' A row is printed only if one line at the bold font's height still fits above the
            ' bottom margin; the bold height is used for plain rows too.
            Do While myNextRowIndex < myView.Count AndAlso y + boldFont.GetHeight(e.Graphics) <= bounds.Bottom
                Dim row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = CType(myView(myNextRowIndex).Row, AnsatzerfassungDataSet.AnsatzerfassungSelectRow)
                ' Store.IsSubtotal decides the font, so subtotal rows come out bold.
                y = PrintLine(e.Graphics, GetCells(row), If(Store.IsSubtotal(row), boldFont, font), widths, bounds.Left, y)
                myNextRowIndex += 1
            Loop
        End Using
        ' When rows remain, the PrintDocument raises PrintPage again and the next page resumes at
        ' myNextRowIndex.
        e.HasMorePages = myNextRowIndex < myView.Count
    End Sub

    ''' <summary>Prints one line, text columns left-aligned and amounts right-aligned; returns the next line's top.</summary>
    Private Shared Function PrintLine(ByVal graphics As Graphics, ByVal cells() As String, ByVal font As Font, ByVal widths() As Single, ByVal left As Single, ByVal y As Single) As Single
        Dim x As Single = left
        Dim height As Single = font.GetHeight(graphics)
        For index As Integer = 0 To cells.Length - 1
            ' NoWrap with ellipsis trimming keeps every cell on one line inside its column,
            ' cutting long text with "…". Only the amount cells (index 2 and up) are
            ' right-aligned.
            Using format As New StringFormat(StringFormatFlags.NoWrap)
                format.Trimming = StringTrimming.EllipsisCharacter
                If index >= 2 Then format.Alignment = StringAlignment.Far
                graphics.DrawString(cells(index), font, Brushes.Black, New RectangleF(x, y, widths(index), height), format)
            End Using
            x += widths(index)
        Next
        Return y + height
    End Function

End Class
