' Prints a server-side Reporting Services report directly to the default printer as EMF page
' images. PrintReport turns the parameter values into report parameters and points a fresh
' ReportViewer at the report. It renders the first page, which also returns the stream ids of the
' remaining pages, then starts a PrintDocument. The PrintPage handler draws one page per event:
' the first from the cached bytes, the rest by rendering each stream id with the same device info.
' The page index, stream ids, device info and first-page bytes are shared fields, so PrintReport
' must set all of them before Print raises the first PrintPage event.
Imports System.IO
Imports System.Drawing.Printing
Imports MiraRex.Utilities
Imports System.Drawing.Imaging
Imports Microsoft.Reporting.WinForms
Imports MiraRex.ApplicationCreator.Reporting
Imports System.Globalization

''' <summary>
''' A class that provides a simple mechanism to print
''' Report Server reports to local printers (Standalone only)
''' </summary>
Public Class ReportPrinter
    Implements IDisposable

    ''' <summary>
    ''' Kept from PrintReport so every later page is rendered with the same size, margins and format
    ''' as the first.
    ''' </summary>
    Private myDeviceInfo As String

    ''' <summary>
    ''' -1 means "draw the cached first page"; values 0 and above index into myStreamIds.
    ''' </summary>
    Private myCurrentPageIndex As Integer
    Private myFirstPageContent As Byte()
    Private myStreamIds As String()
    Private myRenderingOffsetX As Integer
    Private myRenderingOffsetY As Integer

    Private WithEvents myReportViewer As ReportViewer
    Private WithEvents myPrintDocument As PrintDocument

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Private Function CreateDeviceInfo(ByVal report As Procedure, ByRef useLandscape As Boolean) As String
        Dim pageSettings As ReportPageSettings = myReportViewer.ServerReport.GetDefaultPageSettings()
        Dim reportInfo As ReportInformation = Nothing
        ' If the report's own page information cannot be read, the error is logged and the
        ' server's default page settings are used instead.
        Try
            reportInfo = ReportInformation.FromReportProcedure(report)
        Catch ex As Exception
            Logging.Log(ex)
        End Try

        Dim paperWidth As Double
        Dim paperHeight As Double

        If reportInfo Is Nothing Then
            ' PaperSize is in hundredths of an inch; for example 850 x 1100 becomes 8.5 x 11
            ' inches.
            paperWidth = pageSettings.PaperSize.Width / 100
            paperHeight = pageSettings.PaperSize.Height / 100

            ' For landscape the two sides are swapped, so 8.5 x 11 becomes 11 x 8.5.
            If report.PageOrientation = ReportPageOrientation.Landscape Then
                Dim w As Double = paperWidth
                paperWidth = paperHeight
                paperHeight = w

                useLandscape = True
            Else
                useLandscape = False
            End If
        Else
            ' Millimetres are converted to inches; for example 210 x 297 mm gives about 8.27 x
            ' 11.69 inches.
            paperWidth = reportInfo.PageWidthInMM / 25.4
            paperHeight = reportInfo.PageHeightInMM / 25.4

            useLandscape = reportInfo.IsLandscape
        End If

        ' InvariantCulture keeps the decimal point in the inch values regardless of the current
        ' culture's decimal separator.
        Return String.Format(CultureInfo.InvariantCulture,
            "<DeviceInfo>" +
            "<OutputFormat>EMF</OutputFormat>" +
            "<StartPage>1</StartPage>" +
            "<EndPage>65535</EndPage>" +
            "<PageWidth>{0}in</PageWidth>" +
            "<PageHeight>{1}in</PageHeight>" +
            "<MarginTop>{2}in</MarginTop>" +
            "<MarginLeft>{3}in</MarginLeft>" +
            "<MarginRight>{4}in</MarginRight>" +
            "<MarginBottom>{5}in</MarginBottom>" +
             "</DeviceInfo>",
                 paperWidth,
                 paperHeight,
                 pageSettings.Margins.Top / 100,
                 pageSettings.Margins.Left / 100,
                 pageSettings.Margins.Right / 100,
                 pageSettings.Margins.Bottom / 100)
    End Function

    Private Sub myPrintDocument_PrintPage(ByVal sender As Object, ByVal args As PrintPageEventArgs) Handles myPrintDocument.PrintPage
        Try
            Dim mimeType As String = String.Empty
            Dim extension As String = String.Empty
            Dim content As Byte()
            ' Index -1 draws the bytes already returned by Render in PrintReport, so the first
            ' page is not requested from the server twice.
            If myCurrentPageIndex < 0 Then
                content = myFirstPageContent
            Else
                content = myReportViewer.ServerReport.RenderStream(
                    "Image",
                    myStreamIds(myCurrentPageIndex),
                    myDeviceInfo,
                    mimeType,
                    extension)
            End If

            Dim stream As MemoryStream = Nothing

            Try
                stream = New MemoryStream(content)

                Using metaFile = New Metafile(stream)
                    ' Once the Metafile has been built the local reference is cleared, so the
                    ' Finally block closes the stream only if building the Metafile failed.
                    stream = Nothing
                    Dim rect As Rectangle = args.PageBounds
                    ' The page bounds are shifted up and left by the printer's hard margins, so
                    ' the image is placed from the paper edge rather than from the printable area.
                    rect.Offset(myRenderingOffsetX, myRenderingOffsetY)
                    args.Graphics.DrawImage(metaFile, rect)
                End Using
            Finally
                If stream IsNot Nothing Then
                    stream.Close()
                    stream = Nothing
                End If
            End Try

            myCurrentPageIndex += 1

            ' Trace with two stream ids: -1 draws the first page and moves to 0 (more pages); 0
            ' renders stream 0 and moves to 1 (more); 1 renders stream 1 and moves to 2 (done).
            args.HasMorePages = myStreamIds IsNot Nothing AndAlso myCurrentPageIndex < myStreamIds.Length()


            ' The first-page buffer is released after any page, since later pages only use stream
            ' ids.
            myFirstPageContent = Nothing
        Catch ex As Exception
            Logging.Log(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Prints a Reporting Services report.
    ''' </summary>
    ''' <param name="procedure">
    ''' The procedure instance that inidcates the report.
    ''' </param>
    ''' <param name="numberOfCopies">
    ''' The number of copies to print.
    ''' </param>
    ''' <param name="parameterValues">
    ''' The values of the report parameters (by index).
    ''' </param>
    ''' <remarks>
    ''' The report is printed to the default printer with the given number of copies.
    ''' </remarks>
    Public Sub PrintReport(ByVal procedure As Procedure, ByVal numberOfCopies As Short, ByVal ParamArray parameterValues As Object())
        If procedure Is Nothing Then Throw New ArgumentNullException("procedure")

        Try
            procedure.FillReportParameterDescription(parameterValues)

            Dim reportParameters As New List(Of ReportParameter)
            For index As Integer = 0 To procedure.Parameters.Count - 1
                Dim currentParam As ProcedureParameter = procedure.Parameters(index)
                ' Values are matched to parameters by position, so parameterValues needs at least
                ' as many entries as the procedure has parameters; DBNull values are left out and
                ' the server applies its own handling.
                If Not Convert.IsDBNull(parameterValues(index)) Then
                    reportParameters.Add(New ReportParameter(currentParam.Name, currentParam.Template.FormatValueForSqlServerReportingServicesUrlParameter(parameterValues(index))))
                End If
            Next

            ' Each call starts with a new viewer, disposing the one from the previous print.
            If myReportViewer IsNot Nothing Then myReportViewer.Dispose()
            myReportViewer = New ReportViewer()


            myReportViewer.ServerReport.ReportServerUrl = DefaultObjects.ApplicationDescription.GetReportingServicesWebServiceUri()
            myReportViewer.ServerReport.ReportPath = DefaultObjects.ApplicationDescription.ReportingServicesFolder & procedure.ReportName
            myReportViewer.ServerReport.SetParameters(reportParameters)

            Dim mimeType As String = String.Empty
            Dim encoding As String = String.Empty
            Dim extension As String = String.Empty
            Dim warnings As Warning() = Nothing
            Dim useLandscape As Boolean

            myDeviceInfo = CreateDeviceInfo(procedure, useLandscape)

            ' Render returns the first page and fills myStreamIds with the ids of the further
            ' pages.
            myFirstPageContent =
                myReportViewer.ServerReport.Render("Image", myDeviceInfo, mimeType, extension, encoding, myStreamIds, warnings)

            ' When rendering returns no bytes, nothing is printed and no error is raised.
            If myFirstPageContent IsNot Nothing AndAlso myFirstPageContent.Length > 0 Then
                If myPrintDocument IsNot Nothing Then myPrintDocument.Dispose()
                myPrintDocument = New PrintDocument
                ' StandardPrintController prints without the progress dialog that a PrintDocument
                ' shows by default.
                myPrintDocument.PrintController = New StandardPrintController
                myPrintDocument.PrinterSettings.ToPage = Integer.MaxValue
                myPrintDocument.PrinterSettings.Copies = numberOfCopies
                myPrintDocument.DocumentName = procedure.Parent.Parent.Name & " - " & procedure.FriendlyName

                myPrintDocument.DefaultPageSettings.Landscape = useLandscape

                ' Negated hard margins, in hundredths of an inch, become the drawing offsets used
                ' in PrintPage.
                myRenderingOffsetX = -CInt(myPrintDocument.DefaultPageSettings.HardMarginX)
                myRenderingOffsetY = -CInt(myPrintDocument.DefaultPageSettings.HardMarginY)

                If myPrintDocument.PrinterSettings.IsValid Then
                    ' The index is reset right before Print so the first PrintPage event draws the
                    ' cached first page.
                    myCurrentPageIndex = -1
                    myPrintDocument.Print()
                Else
                    Throw New InvalidOperationException("Die Druckeinstellungen sind ungültig.")
                End If
            End If

        Catch e As Exception
            ' Errors are logged and then rethrown unchanged to the caller.
            Logging.Log(e)
            Throw
        End Try
    End Sub

#Region " IDisposable Support "

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The ReportViewer and the PrintDocument are released here.
        If Not Me.disposedValue Then
            If disposing Then
                If myPrintDocument IsNot Nothing Then
                    myPrintDocument.Dispose()
                    myPrintDocument = Nothing
                End If
                If myReportViewer IsNot Nothing Then
                    myReportViewer.Dispose()
                    myReportViewer = Nothing
                End If
            End If
        End If
        ' The flag is set after cleanup, so a second Dispose call finds it set and releases
        ' nothing again.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
End Class
