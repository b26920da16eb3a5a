Imports System.IO
Imports MiraRex.ApplicationCreator
Imports Xunit

Public Class ReportPublishingTests

  ''' <summary>
  ''' 29.7 cm by 21 cm is wider than it is high, so this report is read as landscape with a page
  ''' width of 297 mm.
  ''' </summary>
  Private Const LandscapeA4 As String = "<Report><Page><PageWidth>29.7cm</PageWidth><PageHeight>21cm</PageHeight></Page></Report>"

  ''' <summary>A description whose report folder is new on the (stand-in) report server of this machine.</summary>
  Private Shared Function CreateDescription() As ApplicationDescription
    DefaultObjects.Reset()
    ' The GUID in the name gives each run its own application, and so its own report folder.
    Dim application As New ApplicationDescription("Berichte" & Guid.NewGuid().ToString("N"))
    application.Database = New DatabaseDefinition("BerichteDb")
    application.EnsureReportingServicesOptions()
    ' Setting ReportServerName to "localhost" points the report server options at this machine.
    application.GeneralOptions("ReportServerName").Value = "localhost"
    Return application
  End Function

  Private Shared Function CreateReportsFolder() As String
    Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(folder)
    File.WriteAllText(Path.Combine(folder, "Umsatz.rdl"), LandscapeA4)
    ' 8.5 in by 11 in is portrait: 215.9 mm by 279.4 mm.
    File.WriteAllText(Path.Combine(folder, "Kunden.rdl"), "<Report><Page><PageWidth>8.5in</PageWidth><PageHeight>11in</PageHeight></Page></Report>")
    Return folder
  End Function

  <Fact>
  Public Sub PublishesTheFolderWithProgressAndReadsThePageSetUp()
    Dim application As ApplicationDescription = CreateDescription()
    Dim publisher As New FileReportPublisher(CreateReportsFolder())
    Dim messages As New List(Of ReportPublishingMessageEventArgs)
    AddHandler publisher.PublishingMessage, Sub(sender, e) messages.Add(e)

    ' Both .rdl files in the folder are counted.
    Assert.Equal(2, publisher.ReportCount)
    Assert.True(publisher.PerformUpdate())
    ' The publisher sorts the files by name, so Kunden (index 0) comes before Umsatz. Messages
    ' carry 0 and 1 before each upload and 2 in the final message.
    Assert.Equal({0, 1, 2}, messages.Select(Function(m) m.PublishedReportCount))
    Assert.Contains("Kunden", messages(0).Message)

    ' The page set-up is read back from the server under the report's name, so this also confirms
    ' the upload.
    Dim umsatz As ReportInformation = ReportInformation.FromReportProcedure(application.Database.Procedures.Add("Umsatz", "SELECT 1", ProcedureUsage.Report))
    Assert.True(umsatz.IsLandscape)
    ' 29.7 cm × 10 = 297 mm, compared to 6 decimal places.
    Assert.Equal(297.0, umsatz.PageWidthInMM, 6)
    Dim kunden As ReportInformation = ReportInformation.FromReportProcedure(application.Database.Procedures.Add("Kunden", "SELECT 1", ProcedureUsage.Report))
    Assert.False(kunden.IsLandscape)
    ' 11 in × 25.4 = 279.4 mm.
    Assert.Equal(279.4, kunden.PageHeightInMM, 6)
  End Sub

  <Fact>
  Public Sub CancelStopsBeforeTheNextReport()
    Dim application As ApplicationDescription = CreateDescription()
    Dim publisher As New FileReportPublisher(CreateReportsFolder())
    ' Cancelling on the first message stops the publishing before any report is uploaded.
    AddHandler publisher.PublishingMessage, Sub(sender, e) e.Cancel = True

    Assert.False(publisher.PerformUpdate())
    ' Kunden was never uploaded, so reading its definition from the server is expected to throw
    ' FileNotFoundException.
    Assert.Throws(Of FileNotFoundException)(Function() ReportInformation.FromReportProcedure(application.Database.Procedures.Add("Kunden", "SELECT 1", ProcedureUsage.Report)))
  End Sub

End Class
