Imports MiraRex.ApplicationCreator.DatabaseDiagrams
Imports Xunit

Public Class DocumentationTests

  ''' <summary>With a folder, GetDocumentation writes one page per table and the diagrams into its Content folder.</summary>
  <Fact>
  Public Sub GetDocumentationWritesTheHtmlWithTablePagesAndDiagrams()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "MiraRexDocumentationTest")
    If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
    Dim html As String = application.GetDocumentation(False, folder)
    Assert.Contains("./content/SalesOrder.html", html)
    Assert.Contains("RolePermission_Clerk", html)
    Assert.Contains("CloseOldOrders", html)
    Assert.Contains("CustomerName", IO.File.ReadAllText(IO.Path.Combine(folder, "Content", "Customer.html")))
    Assert.True(IO.File.Exists(IO.Path.Combine(folder, "Content", "SampleShopDb_WithoutInfrastructureTables.gif")))
    ' Every role shows its diagram without infrastructure tables first, as its contents list does, and every table cell is closed.
    Assert.True(html.IndexOf("RolePermissions_Manager_Stripped.gif") < html.IndexOf("RolePermissions_Manager_Full.gif"))
    Assert.Equal(Text.RegularExpressions.Regex.Matches(html, "<td[ >]").Count, Text.RegularExpressions.Regex.Matches(html, "</td>").Count)
    ' Every in-page link finds its bookmark.
    Dim bookmarks = Text.RegularExpressions.Regex.Matches(html, "<a name=""([^""]*)""").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToList()
    Dim links = Text.RegularExpressions.Regex.Matches(html, "<a href=""#([^""]*)""").Cast(Of Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToList()
    Assert.NotEmpty(links)
    Assert.All(links, Sub(link) Assert.Contains(link, bookmarks))
    IO.Directory.Delete(folder, True)
  End Sub

  ''' <summary>Saving the documentation or the user manual is allowed only inside the maker's domain; elsewhere nothing is written.</summary>
  <Fact>
  Public Sub SavingDocumentationAndUserManualOutsideTheDomainWritesNothing()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    Dim rootPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Fabrikam Application Creator Documentation")
    application.SaveDocumentation(False, "MiraRexTest")
    application.SaveHtmlUserManual("MiraRexTest")
    Assert.False(IO.Directory.Exists(IO.Path.Combine(rootPath, "MiraRexTest")))
  End Sub

  <Fact>
  Public Sub DatabaseDiagramLaysOutTheTablesThroughMsagl()
    Dim application As ApplicationDescription = SampleDescription.Create()
    application.Check()
    Dim diagram As New DatabaseDiagram(application, False)
    Using image As Drawing.Bitmap = diagram.ToBitmap()
      Dim customer As TableNode = diagram.Nodes.Single(Function(node) node.UniquePropertyValue.Name = "Customer")
      Dim order As TableNode = diagram.Nodes.Single(Function(node) node.UniquePropertyValue.Name = "SalesOrder")
      Assert.Equal(2, diagram.Nodes.Count)
      ' The referenced table stands left of the one that references it, and both fit in the image.
      Assert.True(customer.Right < order.Left)
      Assert.True(order.Right < image.Width)
    End Using
  End Sub

End Class
