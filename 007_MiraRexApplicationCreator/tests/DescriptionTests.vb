Imports Xunit

Public Class DescriptionTests

  <Fact>
  Public Sub CheckAcceptsTheSampleDescription()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    Assert.NotNull(application.Database.Tables("SalesOrder").FindView)
  End Sub

End Class
