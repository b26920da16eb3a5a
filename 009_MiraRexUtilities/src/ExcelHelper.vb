' Drives a late-bound Excel instance through COM to read and write cell values. It keeps one
' application, one current workbook and one current worksheet in fields, and the overloads without
' a worksheet argument use that current worksheet. Excel starts lazily, and opening or creating a
' workbook first closes the previous one and then selects its first worksheet. The typed getters
' all read through GetCellValue and return a default for blanks or values of the wrong type
' instead of converting them. Quit, also reached through Dispose, closes the workbook, optionally
' quits Excel and drops the COM reference, so a later start creates a fresh instance.
Imports System.Runtime.InteropServices

''' <summary>
''' Hilfsklasse zur Verwendung von Microsoft Office Excel (Version 11 oder darüber)
''' für exzessives Daten-Im-/Export.
''' </summary>
''' <remarks>
''' Um die Implementierung von Klassen zu erleichtern, die nur einen generischen Typ für ihre
''' Anwendungsobjekte besitzen sollen (z.B. Workbook, sei er nun von DAO, ADO.net oder OleDb), wird hier für Excel-
''' Anwendungsobjekte grundsätzlich der Typ Object genommen.
''' </remarks>
Public Class ExcelHelper : Implements IDisposable

#Region "Construction & Destruction"
    ''' <summary>
    ''' The worksheet always belongs to the workbook, and Close clears both together; Quit clears
    ''' the application, after which only members calling EnsureExcelIsStarted get a new one.
    ''' </summary>
    Dim myApplication, _
        myCurrentWorkbook, _
        myCurrentWorksheet As Object

    ''' <summary>
    ''' Starts Excel at most once until Quit resets the field; turning DisplayAlerts off keeps Excel
    ''' from showing prompts, such as save confirmations, that would block automation.
    ''' </summary>
    Private Sub EnsureExcelIsStarted()
        If myApplication Is Nothing Then
            myApplication = CreateObject("Excel.Application")
            myApplication.DisplayAlerts = False
        End If
    End Sub

    ''' <summary>
    ''' Close runs first so the earlier workbook is released; the two False arguments are
    ''' UpdateLinks and ReadOnly, so links are not refreshed and the file opens writable.
    ''' </summary>
    Public Sub Open(ByVal fileName As String)
        EnsureExcelIsStarted()
        Me.Close()
        myCurrentWorkbook = myApplication.Workbooks.Open(fileName, False, False)
        myCurrentWorksheet = GetFirstWorksheet()
    End Sub

    ''' <summary>
    ''' Adds a blank workbook in the running Excel after closing the current one, and makes its
    ''' first sheet current.
    ''' </summary>
    Public Sub CreateWorkbook()
        EnsureExcelIsStarted()
        Me.Close()
        myCurrentWorkbook = myApplication.Workbooks.Add
        myCurrentWorksheet = GetFirstWorksheet()
    End Sub

    ''' <summary>
    ''' Each step has its own Try so that a logged failure in one does not stop the later ones; the
    ''' Finally resets the field even if the release throws, so the next start creates a new Excel.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Public Sub Quit()
        If Not myApplication Is Nothing Then
            Try
                Me.Close()
            Catch ex As Exception
                Logging.Log(ex)
            End Try
            Try
                myApplication.DisplayAlerts = False
            Catch ex As Exception
                Logging.Log(ex)
            End Try
            ' With KeepExcelOpen the process keeps running, but the reference is still released
            ' below, so this helper no longer controls it.
            If Not KeepExcelOpen Then
                Try
                    myApplication.Quit()
                Catch ex As Exception
                    Logging.Log(ex)
                End Try
            End If
            Try
                Try
                    Marshal.ReleaseComObject(myApplication)
                Catch ex As Exception
                    Logging.Log(ex)
                End Try
            Finally
                myApplication = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless both an application and a workbook exist. With KeepWorkbookOpened the
    ''' workbook stays open in Excel, yet the fields are still cleared; otherwise it closes with
    ''' SaveChanges False, discarding unsaved edits.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Public Sub Close()
        If Not myApplication Is Nothing AndAlso Not myCurrentWorkbook Is Nothing Then
            Try
                Try
                    If Not KeepWorkbookOpened Then myCurrentWorkbook.Close(False)
                Catch ex As Exception
                    Logging.Log(ex)
                End Try
            Finally
                myCurrentWorksheet = Nothing
                myCurrentWorkbook = Nothing
            End Try
        End If
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The only property that starts Excel on demand; Visible and Workbooks read myApplication
    ''' directly and need Excel already started.
    ''' </summary>
    Public ReadOnly Property Application() As Object
        Get
            EnsureExcelIsStarted()
            Return myApplication
        End Get
    End Property

    Public Property KeepWorkbookOpened() As Boolean

    Public Property KeepExcelOpen() As Boolean

    Public Property Visible() As Boolean
        Get
            Return myApplication.Visible
        End Get
        Set(ByVal value As Boolean)
            myApplication.Visible = value
        End Set
    End Property

    Public ReadOnly Property Workbooks() As Object
        Get
            Return myApplication.Workbooks
        End Get
    End Property

    Public ReadOnly Property Worksheets() As Object
        Get
            Return If(Not myCurrentWorkbook Is Nothing, myCurrentWorkbook.Worksheets, Nothing)
        End Get
    End Property

    Public ReadOnly Property CurrentWorkbook() As Object
        Get
            Return myCurrentWorkbook
        End Get
    End Property

    ''' <summary>
    ''' The setter accepts only the very same COM object (reference identity via Is) as one in the
    ''' current workbook's Sheets; if none matches, the previous sheet stays current and
    ''' PropertyValueException is thrown.
    ''' </summary>
    Public Property CurrentWorksheet() As Object
        Get
            Return myCurrentWorksheet
        End Get
        Set(ByVal value As Object)
            If value Is Nothing Then Throw New PropertyNullException("CurrentWorksheet")
            If myCurrentWorkbook Is Nothing Then Throw New InvalidOperationException("Can't set CurrentWorksheet while Workbook is not set.")
            For Each currentSheet As Object In myCurrentWorkbook.sheets
                If currentSheet Is value Then
                    myCurrentWorksheet = value
                    Exit For
                End If
            Next
            If myCurrentWorksheet IsNot value Then Throw New PropertyValueException("Can't set CurrentWorksheet to a sheet which isn't part of Current Workbook.", "CurrentWorkSheet")
        End Set
    End Property
#End Region

#Region "Worksheet handling"
    ''' <summary>
    ''' Item is 1-based in Excel, so 1 is the leftmost worksheet; a current workbook is required.
    ''' </summary>
    Public Function GetFirstWorksheet() As Object
        ' nur Sheet zurückgeben, keine anderen Objekte hier. Nicht CType() verwenden, da sonst dynamisches Binden vermieden wird.
        Return myCurrentWorkbook.Worksheets.Item(1)
    End Function

    Public Function GetWorksheetName(ByVal worksheet As Object) As String
        If worksheet Is Nothing Then Throw New ArgumentNullException("worksheet")
        Return worksheet.Name
    End Function

    Public Function GetWorksheetName() As String
        Return GetWorksheetName(myCurrentWorksheet)
    End Function

    ''' <summary>
    ''' Counts the rows of the used range, so it equals the last used row number only when that
    ''' range starts in row 1: data in B3:D10 gives 8.
    ''' </summary>
    Public Shared Function GetLastUsedRowNumber(ByVal worksheet As Object) As Integer
        If worksheet Is Nothing Then Throw New ArgumentNullException("worksheet")
        Return worksheet.UsedRange.Rows.Count
    End Function

    Public Function GetLastUsedRowNumber() As Integer
        Return GetLastUsedRowNumber(myCurrentWorksheet)
    End Function

    ''' <summary>
    ''' Same rule for columns: data in B3:D10 gives 3.
    ''' </summary>
    Public Shared Function GetLastUsedColumnNumber(ByVal worksheet As Object) As Integer
        If worksheet Is Nothing Then Throw New ArgumentNullException("worksheet")
        Return worksheet.UsedRange.Columns.Count
    End Function

    Public Function GetLastUsedColumnNumber() As Integer
        Return GetLastUsedColumnNumber(myCurrentWorksheet)
    End Function
#End Region

#Region "Data retrieval"
    ''' <summary>
    ''' True only for a boxed Boolean True; a text cell reading TRUE or a number 1 gives False.
    ''' </summary>
    Public Function GetBooleanValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Boolean
        Return True.Equals(GetCellValue(worksheet, rowNumber, columnNumber))
    End Function

    Public Function GetBooleanValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Boolean
        Return GetBooleanValue(myCurrentWorksheet, rowNumber, columnNumber)
    End Function

    ''' <summary>
    ''' Row and column are 1-based; the raw Value comes back, so blank cells give Nothing and date
    ''' cells a Date.
    ''' </summary>
    Public Function GetCellValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Object
        Return worksheet.Cells.Item(rowNumber, columnNumber).Value
    End Function

    Public Function GetCellValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Object
        Return GetCellValue(myCurrentWorksheet, rowNumber, columnNumber)
    End Function

    ''' <summary>
    ''' Only numeric CLR types pass; text such as "3.5", a Date or a Boolean yields defaultValue.
    ''' Excel normally delivers numbers as Double, and the other types are widened to Double on
    ''' return.
    ''' </summary>
    Public Function GetDoubleValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Double) As Double
        Dim value As Object = GetCellValue(worksheet, rowNumber, columnNumber)
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return defaultValue
        Else
            Select Case value.GetType
                Case GetType(Double), GetType(Single), GetType(Decimal), GetType(Integer), GetType(Int16), GetType(Byte)
                    Return value
                Case Else
                    Return defaultValue
            End Select
        End If
    End Function

    Public Function GetDoubleValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Double) As Double
        Return GetDoubleValue(myCurrentWorksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Public Function GetDoubleValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Double
        Return GetDoubleValue(worksheet, rowNumber, columnNumber, 0)
    End Function

    Public Function GetDoubleValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Double
        Return GetDoubleValue(myCurrentWorksheet, rowNumber, columnNumber, 0)
    End Function

    ''' <summary>
    ''' Returns the position of the cell text in values, matched exactly and case-sensitively;
    ''' non-text cells read as empty, and no match gives 0, as does a match on the first entry. With
    ''' {"Low","High"}, "High" gives 1 and "high" gives 0.
    ''' </summary>
    Public Function GetEnumerationValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal values() As String) As Object
        Dim index As Integer = Array.IndexOf(Of String)(values, GetStringValue(worksheet, rowNumber, columnNumber))
        Return If(index < 0, 0, index)
    End Function

    ''' <summary>
    ''' The default also serves as fallback for GetDoubleValue; after the Int32 range check, CInt
    ''' rounds half to even: 2.5 gives 2, 3.5 gives 4, and 3E10 gives defaultValue.
    ''' </summary>
    Public Function GetIntegerValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Integer) As Integer
        Dim doubleValue As Double = GetDoubleValue(worksheet, rowNumber, columnNumber, defaultValue)
        If doubleValue >= Int32.MinValue AndAlso doubleValue <= Int32.MaxValue Then
            Return CInt(doubleValue)
        Else
            Return defaultValue
        End If
    End Function

    Public Function GetIntegerValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Integer) As Integer
        Return GetIntegerValue(myCurrentWorksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Public Function GetIntegerValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Integer
        Return GetIntegerValue(worksheet, rowNumber, columnNumber, 0)
    End Function

    Public Function GetIntegerValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Integer
        Return GetIntegerValue(myCurrentWorksheet, rowNumber, columnNumber, 0)
    End Function

    ''' <summary>
    ''' With enforceString any non-empty value is turned into text via ToString, so a number 42
    ''' gives "42"; without it only text cells count and others give an empty string.
    ''' </summary>
    Public Function GetStringValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal enforceString As Boolean) As String
        If enforceString Then
            Dim value As Object = GetCellValue(worksheet, rowNumber, columnNumber)
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            End If
            Return value.ToString
        Else
            Return GetStringValue(worksheet, rowNumber, columnNumber)
        End If
    End Function

    Public Function GetStringValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal enforceString As Boolean) As String
        Return GetStringValue(myCurrentWorksheet, rowNumber, columnNumber, enforceString)
    End Function

    ''' <summary>
    ''' Only values that are a String are returned; numbers, dates and blanks give defaultValue.
    ''' </summary>
    Public Function GetStringValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As String) As String
        Dim value As Object = GetCellValue(worksheet, rowNumber, columnNumber)
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse value.GetType IsNot GetType(String) Then
            Return defaultValue
        Else
            Return CType(value, String)
        End If
    End Function

    Public Function GetStringValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As String) As String
        Return GetStringValue(myCurrentWorksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Public Function GetStringValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As String
        Return GetStringValue(worksheet, rowNumber, columnNumber, String.Empty)
    End Function

    Public Function GetStringValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As String
        Return GetStringValue(myCurrentWorksheet, rowNumber, columnNumber, String.Empty)
    End Function

    ''' <summary>
    ''' Reads Formula rather than Value, so a formula cell yields its formula text and a constant
    ''' cell its entry, trimmed.
    ''' </summary>
    Public Function GetStringFormulaValue(ByVal worksheet As Object, ByVal rowIndex As Integer, ByVal columnIndex As Integer) As String
        Return DirectCast(worksheet.Cells.Item(rowIndex, columnIndex).Formula, String).Trim
    End Function

    ''' <summary>
    ''' Excel stores times as fractions of a day, so a Double of 0.5 becomes 12 hours; only Double
    ''' values are accepted.
    ''' </summary>
    Public Function GetTimeSpanValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As TimeSpan) As TimeSpan
        Dim value As Object = GetCellValue(worksheet, rowNumber, columnNumber)
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse value.GetType IsNot GetType(Double) Then
            Return defaultValue
        Else
            Return TimeSpan.FromHours(CDbl(value) * 24)
        End If
    End Function

    ''' <summary>
    ''' Converts the day fraction straight to ticks: 0.25 times 864,000,000,000 ticks per day gives
    ''' 216,000,000,000, six hours; a non-numeric cell reads as 0 and gives 0.
    ''' </summary>
    Public Function GetTimeSpanTickValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Long
        Return Convert.ToInt64((GetDoubleValue(worksheet, rowNumber, columnNumber)) * Convert.ToDouble(TimeSpan.TicksPerDay))
    End Function

    Public Function GetTimeSpanValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As TimeSpan) As TimeSpan
        Return GetTimeSpanValue(myCurrentWorksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Public Function GetTimeSpanValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As TimeSpan
        Return GetTimeSpanValue(worksheet, rowNumber, columnNumber, TimeSpan.FromTicks(0))
    End Function

    Public Function GetTimeSpanValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As TimeSpan
        Return GetTimeSpanValue(myCurrentWorksheet, rowNumber, columnNumber, TimeSpan.FromTicks(0))
    End Function

    ''' <summary>
    ''' Only values delivered as Date count; a date written as text or a plain number gives
    ''' defaultValue, by default Date.MinValue.
    ''' </summary>
    Public Function GetDateValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Date) As Date
        Dim value As Object = GetCellValue(worksheet, rowNumber, columnNumber)
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse value.GetType IsNot GetType(Date) Then
            Return defaultValue
        Else
            Return value
        End If
    End Function

    Public Function GetDateValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Date) As Date
        Return GetDateValue(myCurrentWorksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Public Function GetDateValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Date
        Return GetDateValue(worksheet, rowNumber, columnNumber, Date.MinValue)
    End Function

    Public Function GetDateValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Date
        Return GetDateValue(myCurrentWorksheet, rowNumber, columnNumber, Date.MinValue)
    End Function

    ''' <summary>
    ''' Because GetStringValue returns an empty string for non-text cells, a numeric cell yields
    ''' defaultValue; only text cells are parsed, using the current culture.
    ''' </summary>
    Public Function GetDecimalValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Decimal) As Decimal
        Dim inputValue As String = GetStringValue(worksheet, rowNumber, columnNumber)
        Dim outputValue As Decimal
        If (Decimal.TryParse(inputValue, outputValue)) Then
            Return outputValue
        Else
            Return defaultValue
        End If
    End Function
#End Region

#Region "Data update"
    Public Sub SetCellValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal newValue As Object)
        SetCellValue(myCurrentWorksheet, rowNumber, columnNumber, newValue)
    End Sub

    ''' <summary>
    ''' Assigning to Cells(row, column) sets the cell's default property, its value, through late
    ''' binding.
    ''' </summary>
    Public Sub SetCellValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal newValue As Object)
        worksheet.Cells(rowNumber, columnNumber) = newValue
    End Sub
#End Region

#Region "Saving"
    Public Sub Save()
        CurrentWorkbook.Save()
    End Sub
#End Region

#Region "Disposing"
    ''' <summary>
    ''' disposedValue lets Quit run only on the first Dispose; with disposing False nothing is
    ''' released.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                Me.Quit()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln sich überflüssige Aufrufe
#End Region
#End Region

End Class
