' STAND-IN for the report viewer control Microsoft.Reporting.WinForms, a report renderer that no
' registry serves and that is not rebuilt here. Only the members that 008 (ReportPrinter,
' TableReportViewer, ReportPreviewWindow, DataChangeRequestPrintPreview, ApplicationCompleter)
' calls. It keeps what it is given (server, path, parameters, data sources) and renders nothing:
' rendering and refreshing say that no renderer is present, as the real control says of a
' report server it can't reach.

Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.IO

''' <summary>How the viewer sizes the rendered page.</summary>
Public Enum ZoomMode
    FullPage
    PageWidth
    Percent
End Enum

''' <summary>Whether the report is processed by a report server or by the viewer itself.</summary>
Public Enum ProcessingMode
    Local
    Remote
End Enum

''' <summary>A named report parameter with its values as text.</summary>
Public Class ReportParameter
    Public Sub New(ByVal name As String, ByVal value As String)
        Me.Name = name
        Values.Add(value)
    End Sub

    Public Property Name As String
    Public ReadOnly Property Values As New List(Of String)
End Class

''' <summary>A named data source of a local report.</summary>
Public Class ReportDataSource
    Public Property Name As String
    Public Property Value As Object
End Class

''' <summary>A warning reported while rendering.</summary>
Public Class Warning
    Public Property Message As String
End Class

''' <summary>Paper size and margins of a report, in hundredths of an inch.</summary>
Public Class ReportPageSettings
    Public Sub New(ByVal paperSize As PaperSize, ByVal margins As Margins)
        Me.PaperSize = paperSize
        Me.Margins = margins
    End Sub

    Public ReadOnly Property PaperSize As PaperSize
    Public ReadOnly Property Margins As Margins
End Class

Public Class ReportErrorEventArgs
    Inherits EventArgs

    Public Sub New(ByVal exception As Exception)
        Me.Exception = exception
    End Sub

    Public ReadOnly Property Exception As Exception
    Public Property Handled As Boolean
End Class

Public Class RenderingCompleteEventArgs
    Inherits EventArgs
End Class

''' <summary>A report kept on a report server, known by the server's address and its path.</summary>
Public Class ServerReport
    Public Property ReportServerUrl As Uri
    Public Property ReportPath As String = String.Empty
    Public Property Timeout As Integer = 600000
    Public ReadOnly Property Parameters As New List(Of ReportParameter)

    Public Sub SetParameters(ByVal parameters As IEnumerable(Of ReportParameter))
        For Each parameter In parameters
            Me.Parameters.RemoveAll(Function(p) p.Name = parameter.Name)
            Me.Parameters.Add(parameter)
        Next
    End Sub

    ''' <summary>A4 portrait with margins of one inch: the stand-in reads no report definition.</summary>
    Public Function GetDefaultPageSettings() As ReportPageSettings
        Return New ReportPageSettings(New PaperSize("A4", 827, 1169), New Margins(100, 100, 100, 100))
    End Function

    Public Function Render(ByVal format As String, ByVal deviceInfo As String, ByRef mimeType As String, ByRef fileNameExtension As String, ByRef encoding As String, ByRef streamIds As String(), ByRef warnings As Warning()) As Byte()
        Throw ReportViewer.NoRenderer(Me)
    End Function

    Public Sub Render(ByVal format As String, ByVal deviceInfo As String, ByVal urlAccessParameters As Specialized.NameValueCollection, ByVal reportStream As Stream, ByRef mimeType As String, ByRef fileNameExtension As String)
        Throw ReportViewer.NoRenderer(Me)
    End Sub

    Public Function RenderStream(ByVal format As String, ByVal streamId As String, ByVal deviceInfo As String, ByRef mimeType As String, ByRef encoding As String) As Byte()
        Throw ReportViewer.NoRenderer(Me)
    End Function
End Class

''' <summary>A report processed by the viewer from an embedded definition and its data sources.</summary>
Public Class LocalReport
    Public Property ReportEmbeddedResource As String
    Public ReadOnly Property DataSources As New List(Of ReportDataSource)
End Class

''' <summary>
''' The viewer control. It shows which report it was asked for; refreshing raises ReportRefresh and
''' then ReportError, since there is no renderer.
''' </summary>
Public Class ReportViewer
    Inherits UserControl

    Private ReadOnly myMessage As New Label With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(myMessage)
    End Sub

    Public Event ReportRefresh As CancelEventHandler
    Public Event ReportError As EventHandler(Of ReportErrorEventArgs)
    Public Event RenderingComplete As EventHandler(Of RenderingCompleteEventArgs)

    Public Property ServerReport As New ServerReport
    Public Property LocalReport As New LocalReport
    Public Property ProcessingMode As ProcessingMode = ProcessingMode.Local
    Public Property ZoomMode As ZoomMode = ZoomMode.Percent
    Public Property ZoomPercent As Integer = 100
    Public Property ShowParameterPrompts As Boolean = True
    Public Property ShowCredentialPrompts As Boolean = True
    Public Property DocumentMapWidth As Integer

    Friend Shared Function NoRenderer(ByVal report As ServerReport) As NotSupportedException
        Return New NotSupportedException(String.Format("Kein Berichts-Renderer vorhanden: der Bericht '{0}' von '{1}' kann nicht angezeigt werden.", report.ReportPath, report.ReportServerUrl))
    End Function

    Public Sub RefreshReport()
        Dim refreshArgs As New CancelEventArgs
        RaiseEvent ReportRefresh(Me, refreshArgs)
        If refreshArgs.Cancel Then Return
        Dim errorArgs As New ReportErrorEventArgs(If(ProcessingMode = ProcessingMode.Remote, NoRenderer(ServerReport),
            New NotSupportedException(String.Format("Kein Berichts-Renderer vorhanden: der Bericht '{0}' kann nicht angezeigt werden.", LocalReport.ReportEmbeddedResource))))
        myMessage.Text = errorArgs.Exception.Message
        RaiseEvent ReportError(Me, errorArgs)
    End Sub

    Public Sub Reset()
        ServerReport = New ServerReport
        LocalReport = New LocalReport
        myMessage.Text = String.Empty
    End Sub
End Class
