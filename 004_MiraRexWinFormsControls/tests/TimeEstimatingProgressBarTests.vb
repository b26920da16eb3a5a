Imports Xunit

Public Class TimeEstimatingProgressBarTests

    <Fact>
    Public Sub ShowsProgressAndTheDurationWhenFinished()
        Dim bar As New TimeEstimatingProgressBar
        Using f = Host(bar)
            bar.TotalWorkItems = 40
            bar.Start()
            bar.FinishedWorkItems = 10
            ' 10 of 40 work items gives a ratio of 0.25.
            Assert.Equal(0.25F, bar.CompletionRatio)
            ' The inner bar's Value is the item count (10), not a percentage.
            Assert.Equal(10, Find(Of ProgressBar)(bar, "CProgressBar").Value)
            bar.Text = "Lesen"
            Assert.Equal("Lesen", Find(Of Label)(bar, "CCurrentAction").Text)

            bar.Finish()
            ' Finish fills the inner bar up to TotalWorkItems (40).
            Assert.Equal(40, Find(Of ProgressBar)(bar, "CProgressBar").Value)
            ' After Finish, the remaining-time label shows the elapsed duration instead, beginning
            ' with "Dauer: ".
            Assert.StartsWith("Dauer: ", Find(Of Label)(bar, "CRemainingTime").Text)
        End Using
    End Sub

End Class
