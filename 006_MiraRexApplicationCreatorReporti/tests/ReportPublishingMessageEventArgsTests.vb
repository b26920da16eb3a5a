Imports Xunit

Public Class ReportPublishingMessageEventArgsTests

  <Fact>
  Public Sub MessageIsRequired()
    Assert.Throws(Of ArgumentNullException)(Function() New ReportPublishingMessageEventArgs(Nothing, 1, 0))
    ' An empty message is refused like Nothing, and both throw ArgumentNullException.
    Assert.Throws(Of ArgumentNullException)(Function() New ReportPublishingMessageEventArgs("", 1, 0))
  End Sub

  <Fact>
  Public Sub PublishedCountStaysWithinReportCount()
    ' A negative report count is out of range.
    Assert.Throws(Of ArgumentOutOfRangeException)(Function() New ReportPublishingMessageEventArgs("m", -1, 0))
    Assert.Throws(Of ArgumentOutOfRangeException)(Function() New ReportPublishingMessageEventArgs("m", 5, -1))
    ' The published count must lie between 0 and the report count: 6 of 5 fails, while 5 of 5, the
    ' value of the final message, is accepted.
    Assert.Throws(Of ArgumentOutOfRangeException)(Function() New ReportPublishingMessageEventArgs("m", 5, 6))
    Dim e As New ReportPublishingMessageEventArgs("m", 5, 5)
    Assert.Equal(5, e.PublishedReportCount)
  End Sub

End Class
