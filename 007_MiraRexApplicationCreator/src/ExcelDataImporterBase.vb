''' <summary>The ExcelDataImporterBase class is a base class for importers which import Microsoft Excel files.</summary>
''' <remarks><p class="Remarks">This class handles everything related to opening, processing and closing the Excel
''' file. You must only retrieve the data you need.</p>
''' <p class="Remarks">The datatype of data in Excel cells is rather freedom. You can store every
''' type of data. Therefore most methods in this class offer methods to retrieve a specific datatype from
''' a specific column and row of the worksheet, the default sheet 1. Bad datatypes deliver a default value
''' which is either Nothing for strings or Database.NullDate for dates and times. You cannot set Nothing to
''' be the default value for a date or time column.</p>
''' <p class="Remarks">If you access the currently processed Excel file and change the value of any cell, the file
''' will have been modified when saved.</p></remarks>
Public MustInherit Class ExcelDataImporterBase
    Inherits FileDataImporterBase
    Implements IDisposable

#Region " Constructors "
    Protected Sub New()
        'nothing to do
    End Sub

    Protected Sub New(ByVal dbFactory As IDBFactory)
        MyBase.New(dbFactory)
    End Sub
#End Region

    ''' <summary>
    ''' One Excel helper is created per import run and serves every file in FileNames.
    ''' </summary>
    Protected Overrides Sub BeforeImport()
        MyBase.BeforeImport()
        myExcel = New MiraRex.Utilities.ExcelHelper
    End Sub

    ''' <summary>
    ''' Close runs in Finally so that a failing ImportExcelFile does not leave the workbook open for
    ''' the next file or for Quit.
    ''' </summary>
    Protected Overrides Sub ImportFile(ByVal fileName As String)
        myExcel.Open(fileName)
        Try
            ImportExcelFile()
        Finally
            myExcel.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The Try block ensures the base AfterImport runs even if quitting Excel throws.
    ''' </summary>
    Protected Overrides Sub AfterImport()
        Try
            myExcel.Quit()
        Finally
            MyBase.AfterImport()
        End Try
    End Sub

    ''' <summary>
    ''' Runs while the current file's workbook is open. The workbook is closed as soon as this
    ''' method returns.
    ''' </summary>
    Protected MustOverride Sub ImportExcelFile()

#Region " Underlaying Excel application and workbook "
    ''' <summary>
    ''' Returned as Object, so callers use late binding and need no Excel type library reference.
    ''' </summary>
    Protected ReadOnly Property ExcelApplication() As Object
        Get
            Return myExcel.Application
        End Get
    End Property

    Protected ReadOnly Property CurrentWorkbook() As Object
        Get
            Return myExcel.CurrentWorkbook
        End Get
    End Property

    Protected Function GetFirstWorksheet() As Object
        ' Excel collections start at index 1, so Item(1) is the first worksheet.
        Return myExcel.CurrentWorkbook.Worksheets.Item(1)
    End Function
#End Region

#Region " Find used ranges "
    Protected Function GetLastUsedRowNumber(ByVal worksheet As Object) As Integer
        Return MiraRex.Utilities.ExcelHelper.GetLastUsedRowNumber(worksheet)
    End Function

    Protected Function GetLastUsedRowNumber() As Integer
        Return myExcel.GetLastUsedRowNumber
    End Function

    Protected Function GetLastUsedColumnNumber(ByVal worksheet As Object) As Integer
        Return MiraRex.Utilities.ExcelHelper.GetLastUsedColumnNumber(worksheet)
    End Function

    Protected Function GetLastUsedColumnNumber() As Integer
        Return myExcel.GetLastUsedColumnNumber
    End Function
#End Region

#Region " Get values from cells "
    Protected Function GetCellValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Object
        Return myExcel.GetCellValue(worksheet, rowNumber, columnNumber).Value
    End Function

    Protected Function GetCellValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Object
        Return myExcel.GetCellValue(rowNumber, columnNumber)
    End Function

    Protected Function GetDoubleValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Double) As Double
        Return myExcel.GetDoubleValue(worksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetDoubleValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Double) As Double
        Return myExcel.GetDoubleValue(rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetDoubleValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Double
        Return myExcel.GetDoubleValue(worksheet, rowNumber, columnNumber)
    End Function

    Protected Function GetDoubleValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Double
        Return myExcel.GetDoubleValue(rowNumber, columnNumber)
    End Function

    ''' <summary>
    ''' The Integer default is widened to Double, and the result goes through CInt. CInt rounds half
    ''' to even, so 2.5 becomes 2 and 3.5 becomes 4. Values outside the Integer range throw
    ''' OverflowException.
    ''' </summary>
    Protected Function GetIntegerValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Integer) As Integer
        Return CInt(myExcel.GetDoubleValue(worksheet, rowNumber, columnNumber, defaultValue))
    End Function

    Protected Function GetIntegerValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Integer) As Integer
        Return myExcel.GetIntegerValue(rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetIntegerValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Integer
        Return myExcel.GetIntegerValue(worksheet, rowNumber, columnNumber)
    End Function

    Protected Function GetIntegerValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Integer
        Return myExcel.GetIntegerValue(rowNumber, columnNumber)
    End Function

    Protected Function GetStringValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As String) As String
        Return myExcel.GetStringValue(worksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetStringValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As String) As String
        Return myExcel.GetStringValue(rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetStringValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As String
        Return myExcel.GetStringValue(worksheet, rowNumber, columnNumber)
    End Function

    Protected Function GetStringValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As String
        Return myExcel.GetStringValue(rowNumber, columnNumber)
    End Function

    Protected Function GetTimeSpanValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As TimeSpan) As TimeSpan
        Return myExcel.GetTimeSpanValue(worksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetTimeSpanValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As TimeSpan) As TimeSpan
        Return myExcel.GetTimeSpanValue(rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetTimeSpanValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As TimeSpan
        Return myExcel.GetTimeSpanValue(worksheet, rowNumber, columnNumber)
    End Function

    Protected Function GetTimeSpanValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As TimeSpan
        Return myExcel.GetTimeSpanValue(rowNumber, columnNumber)
    End Function

    Protected Function GetDateValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Date) As Date
        Return myExcel.GetDateValue(worksheet, rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetDateValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal defaultValue As Date) As Date
        Return myExcel.GetDateValue(rowNumber, columnNumber, defaultValue)
    End Function

    Protected Function GetDateValue(ByVal worksheet As Object, ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Date
        Return myExcel.GetDateValue(worksheet, rowNumber, columnNumber, Date.MinValue)
    End Function

    Protected Function GetDateValue(ByVal rowNumber As Integer, ByVal columnNumber As Integer) As Date
        Return myExcel.GetDateValue(rowNumber, columnNumber)
    End Function
#End Region

#Region " IDisposable Support "
    ''' <summary>
    ''' Assigned in BeforeImport and cleared in Dispose. Until BeforeImport runs, the members that
    ''' use it have no helper.
    ''' </summary>
    Private myExcel As MiraRex.Utilities.ExcelHelper
    Private disposedValue As Boolean                ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Repeated Dispose calls do nothing after the first.
        If Not disposedValue Then
            If disposing Then
                If myExcel IsNot Nothing Then myExcel.Dispose()
            End If
            myExcel = Nothing
        End If
        disposedValue = True
    End Sub

    ' Diesen Code hinzufügen, um die Freigabe durch Dispose korrekt zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie den Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
