Imports MiraRex.ApplicationCreator

''' <summary>
''' Publishes the application's reports to its report server (the Reporting Services options of
''' DefaultObjects.ApplicationDescription) as a step of the version update. Each report is
''' announced with a PublishingMessage, which is also passed on as Progress; setting Cancel, or
''' AbortRequested on the progress, stops the publishing before the next report.
''' </summary>
Public MustInherit Class ReportPublisherBase
  Implements IVersionUpdateActor

  Public MustOverride ReadOnly Property ReportCount() As Integer

  ''' <summary>The name under which the report is published, index from 0 to ReportCount - 1.</summary>
  Protected MustOverride Function GetReportName(ByVal index As Integer) As String

  ''' <summary>The report definition (RDL) of the report with the given index.</summary>
  Protected MustOverride Function GetReportDefinition(ByVal index As Integer) As Byte()

  Public Event PublishingMessage As EventHandler(Of ReportPublishingMessageEventArgs)

  Public Event Progress As EventHandler(Of IVersionUpdateActor.ProgressEventArgs) Implements IVersionUpdateActor.Progress

  Public Sub OnProgress(ByVal e As IVersionUpdateActor.ProgressEventArgs) Implements IVersionUpdateActor.OnProgress
    RaiseEvent Progress(Me, e)
  End Sub

  Protected Overridable Sub OnPublishingMessage(ByVal e As ReportPublishingMessageEventArgs)
    RaiseEvent PublishingMessage(Me, e)
    Dim progressArgs As New IVersionUpdateActor.ProgressEventArgs(e.Message, e.ReportCount, e.PublishedReportCount)
    OnProgress(progressArgs)
    If progressArgs.AbortRequested Then e.Cancel = True
  End Sub

  ''' <summary>Publishes every report; False where the publishing was cancelled.</summary>
  Public Function PerformUpdate() As Boolean Implements IVersionUpdateActor.PerformUpdate
    Dim description As ApplicationDescription = DefaultObjects.ApplicationDescription
    Dim server As New ReportServer.ReportingService(description.GetReportingServicesWebServiceUri())
    Dim count As Integer = Me.ReportCount
    Dim message As ReportPublishingMessageEventArgs
    For index As Integer = 0 To count - 1
      Dim reportName As String = GetReportName(index)
      message = New ReportPublishingMessageEventArgs(String.Format("Bericht {0} wird hochgeladen...", reportName), count, index)
      OnPublishingMessage(message)
      If message.Cancel Then Return False
      server.CreateReport(reportName, description.ReportingServicesFolder, True, GetReportDefinition(index))
    Next
    message = New ReportPublishingMessageEventArgs("Die Berichte wurden hochgeladen.", count, count)
    OnPublishingMessage(message)
    Return Not message.Cancel
  End Function

End Class
