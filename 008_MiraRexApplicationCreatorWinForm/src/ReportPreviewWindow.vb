' An MDI child window that renders a server-side Reporting Services report in a ReportViewer and
' records each execution in the procedure invocation log. DisplayReport must be called first: it
' stores the report and its parameter values, which the logging, the zoom keys and the appearance
' key all read. Viewer events drive the log entry's life: a refresh opens one, and completion or
' an error closes it. Zoom settings are kept per report in user configuration, restored once when
' the window first becomes visible and saved on closing. Reload is the only document command the
' window offers.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Microsoft.Reporting.WinForms

Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.Configuration
Imports MiraRex.Utilities

Public Partial Class ReportPreviewWindow
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm
    Implements IDataDocument

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "IDataDocument"
    ' add AvailableCommandsChanged event
    Public Event AvailableCommandsChanged As EventHandler Implements IDataDocument.AvailableCommandsChanged

    ' create OnAvailableCommandsChanged method for raise event
    Protected Sub OnAvailableCommandsChanged()
        RaiseEvent AvailableCommandsChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Only Reload is offered, matching what PerformCommand handles.
    ''' </summary>
    Public ReadOnly Property CommandAvailable(ByVal command As IDataDocument.DataDocumentCommand) As Boolean Implements IDataDocument.CommandAvailable
        Get
            Return (command = IDataDocument.DataDocumentCommand.Reload)
        End Get
    End Property

    ''' <summary>
    ''' Any command other than Reload falls through and returns False, the Boolean default.
    ''' </summary>
    Public Function PerformCommand(ByVal command As IDataDocument.DataDocumentCommand, ByVal askUserFirst As Boolean) As Boolean Implements IDataDocument.PerformCommand
        If (command = IDataDocument.DataDocumentCommand.Reload) Then
            Me.UseWaitCursor = True
            Try
                Me.CReportViewer.RefreshReport()
            Finally
                ' The wait cursor is cleared even when the refresh throws.
                Me.UseWaitCursor = False
            End Try
            Return True
        End If
    End Function
#End Region

    ''' <summary>
    ''' This method is empty because it is needed to fulfill the interface IDataDocument and reference fields are required "data, which is displayed by the document and
    ''' may be changed by the user". But the user cannot change data.
    ''' </summary>
    Public Sub ReloadReferenceData() Implements IDataDocument.ReloadReferenceData
    End Sub

    ''' <summary>
    ''' Set by DisplayReport and read by logging, zoom storage and the appearance key. Until then
    ''' myReport is Nothing.
    ''' </summary>
    Private myReport As Procedure
    Private myParameterValues As Object()
    ''' <summary>
    ''' The open log entry for the current execution, or Nothing when none is running.
    ''' </summary>
    Private myLogEntry As ProcedureInvocationLogTable.ProcedureInvocationLogEntry

    Private Sub StartLogging()
        Dim logTable As ProcedureInvocationLogTable = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationLogTable
        ' Logging happens only when the log table exists, execution logging is switched on and the
        ' current user may insert into the table. An entry still open from an unfinished render is
        ' closed first with the message "Refresh", so entries never overlap.
        If (Not logTable Is Nothing) AndAlso DefaultObjects.ApplicationDescription.ReportingServicesLogExecution AndAlso logTable.EditView.GetCurrentUserPermissions().IsGranted(Operations.InsertIntoFirstTable) Then
            FinishLogging("Refresh")
            Me.myLogEntry = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationLogTable.StartEntry(Nothing, Me.myReport, Me.myParameterValues)
        End If
    End Sub

    ''' <summary>
    ''' The entry is cleared in Finally, so even if Finish throws, the entry is dropped and a later
    ''' call cannot finish it twice.
    ''' </summary>
    Private Sub FinishLogging(ByVal errorMessage As String)
        If (Not Me.myLogEntry Is Nothing) Then
            Try
                Me.myLogEntry.Finish(errorMessage)
            Finally
                Me.myLogEntry = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Each key combines the prefix, the report name and a postfix. For example, a report named
    ''' Sales gives ReportPreviewZoomSalesZoomMode and ReportPreviewZoomSalesZoomPercent.
    ''' </summary>
    Private Const ZoomKeyPrefix As String = "ReportPreviewZoom"
    Private Const ZoomModePostfix As String = "ZoomMode"
    Private Const ZoomPercentPostfix As String = "ZoomPercent"

    Private Sub StoreZoom()
        ConfigurationManager.Item(ZoomKeyPrefix & Me.myReport.ReportName & ZoomModePostfix, OptionScope.User) = CReportViewer.ZoomMode
        ' The percent is stored only in Percent mode, so other modes leave the previously stored
        ' percent untouched.
        If (CReportViewer.ZoomMode) = ZoomMode.Percent Then
            ConfigurationManager.Item(ZoomKeyPrefix & Me.myReport.ReportName & ZoomPercentPostfix, OptionScope.User) = CReportViewer.ZoomPercent
        End If
    End Sub

    Dim myWasZoomRestored As Boolean
    Private Sub RestoreZoom()
        ' Zoom is restored once per window, so hiding and showing the window again does not
        ' override a zoom the user changed meanwhile.
        If (Not Me.myWasZoomRestored) Then
            Me.myWasZoomRestored = True
            ' The default mode is the report hint's ZoomMode when a hint supplies one, otherwise
            ' PageWidth. The stored percent defaults to 100.
            Dim defaultZoomMode As ZoomMode = If(Hints.ReportProcedureHint.Find(Me.myReport.Hints)?.ZoomMode, ZoomMode.PageWidth)
            Dim storedZoomMode As ZoomMode = DirectCast(ConfigurationManager.Item(ZoomKeyPrefix & Me.myReport.ReportName & ZoomModePostfix, OptionScope.User, defaultZoomMode), ZoomMode)
            CReportViewer.ZoomMode = storedZoomMode
            If (storedZoomMode = ZoomMode.Percent) Then
                Dim zoomPercent As Integer = DirectCast(ConfigurationManager.Item(ZoomKeyPrefix & Me.myReport.ReportName & ZoomPercentPostfix, OptionScope.User, 100), Integer)
                CReportViewer.ZoomPercent = zoomPercent
            End If
        End If
    End Sub

    Private Sub ReportPreviewWindow_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If (Me.Visible) Then
            ' Without saved appearance, the windows are tiled only when this is the sole MDI
            ' child, so the layout of other open windows is left alone.
            If (Me.IsPersistedAppearanceAvailable) Then
                ' restore persisted appearance
                Me.RestoreAppearance(True)
            ElseIf (Me.MdiParent.MdiChildren.Length = 1) Then
                ' if no appearance data is saved, make window visible and avoid window display outside the visible screen area
                Me.MdiParent.LayoutMdi(MdiLayout.TileHorizontal)
            End If
            Me.RestoreZoom()
        End If
    End Sub

    Private Sub CReportViewer_RenderingComplete(sender As Object, e As Microsoft.Reporting.WinForms.RenderingCompleteEventArgs) Handles CReportViewer.RenderingComplete
        ' An empty message marks a completed rendering in the log entry.
        Me.FinishLogging(String.Empty)
    End Sub

    Private Sub CReportViewer_ReportError(sender As Object, e As Microsoft.Reporting.WinForms.ReportErrorEventArgs) Handles CReportViewer.ReportError
        Me.FinishLogging(e.Exception.Message)
    End Sub

    Private Sub CReportViewer_ReportRefresh(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles CReportViewer.ReportRefresh
        ' Each refresh raised by the viewer opens a new log entry.
        Me.StartLogging()
    End Sub

    Private Sub ReportPreviewWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Me.StoreZoom()
    End Sub

    ''' <inheritdoc />
    Protected Overrides ReadOnly Property PersistedAppearanceKey As String
        Get
            ' A per-report key lets each report's preview remember its own appearance. Before
            ' DisplayReport runs, the key falls back to the shared one.
            Return If(Me.myReport Is Nothing, "ReportPreview", "ReportPreview-" & Me.myReport.Name)
        End Get
    End Property

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Friend Sub DisplayReport(ByVal report As Procedure, ByVal ParamArray parameterValues As Object())
        If report Is Nothing Then
            Throw New ArgumentNullException("report")
        End If
        If parameterValues Is Nothing Then
            Throw New ArgumentNullException("parameterValues")
        End If

        Me.myReport = report
        Me.Text = report.FriendlyName & " - Berichtsvorschau"

        Try
            CReportViewer.ServerReport.ReportServerUrl = DefaultObjects.ApplicationDescription.GetReportingServicesWebServiceUri()
            ' The report path is the configured folder string followed directly by ReportName, so
            ' any separator must be part of the folder setting.
            CReportViewer.ServerReport.ReportPath = DefaultObjects.ApplicationDescription.ReportingServicesFolder & report.ReportName

            Dim parameters As New List(Of ReportParameter)
            Me.myParameterValues = parameterValues
            ' Values are matched to report parameters by position, so parameterValues needs at
            ' least report.Parameters.Count entries, and a shorter array throws inside the Try.
            ' DBNull values are left out of the list sent to the server, and the rest are
            ' formatted as URL parameter strings by each parameter's template.
            For index As Integer = 0 To report.Parameters.Count - 1
                Dim paramDesc As ProcedureParameter = report.Parameters(index)
                Dim paramValue As Object = parameterValues(index)
                If (Not Convert.IsDBNull(paramValue)) Then
                    parameters.Add(New ReportParameter(paramDesc.Name, paramDesc.Template.FormatValueForSqlServerReportingServicesUrlParameter(paramValue)))
                End If
            Next
            CReportViewer.ServerReport.SetParameters(parameters)
            ' A value of -1 removes the request time limit for long-running reports.
            Me.CReportViewer.ServerReport.Timeout = -1
            CReportViewer.RefreshReport()

            ' Logging starts here only if the refresh above has not already opened an entry, so
            ' one call yields at most one entry.
            If (Me.myLogEntry Is Nothing) Then
                Me.StartLogging()
            End If

            Me.CRenderingImpossibleLabel.Visible = False
            Me.CReportViewer.Visible = True
        Catch ex As Exception
            ' Any failure while configuring or refreshing is logged, and the viewer is replaced by
            ' the label saying the report cannot be rendered.
            Logging.Log(ex)
            Me.CReportViewer.Visible = False
            Me.CRenderingImpossibleLabel.Visible = True
        End Try
    End Sub

End Class
