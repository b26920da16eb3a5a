Imports MiraRex.ApplicationCreator.WinForms.DocumentFilling
Imports Xunit

Public Class DocumentFillingTests

  ''' <summary>
  ''' The standard fillers fill the placeholders of a Word document and of an Excel workbook open in the
  ''' running program, and open an Outlook mail from its template; each is chosen by the file's extension.
  ''' </summary>
  <Fact>
  Public Sub FillersFillWordExcelAndOutlookDocuments()
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    completer.MainForm.Show()
    completer.RegisterStandardDocumentFillers()
    Dim customer As Table = completer.ApplicationDescription.Database.Tables("Customer")
    Dim values As New PlaceholderNameValueDictionary
    values.Add("Kunde", customer.Fields("CustomerName"), "Meier", "Meier")
    values.Add("Besuche", customer.Fields("Visits"), 12, "12")
    Dim filler = Function(extension As String) completer.DocumentFillers.Single(Function(f) f.CanHandle(extension))

    Dim document As Object = MiraRex.RunningObjects.GetObject(, "Word.Application").Documents.Open("Brief.docx")
    document.Range.Text = "Sehr geehrter Herr {Kunde}, {Unbekannt}danke."
    Dim args As New FillDocumentArgs("Brief.docx", values)
    Assert.True(filler("docx").FillDocument(args))
    Assert.True(args.DocumentWasOpenedInTargetApplication)
    Assert.Equal("Sehr geehrter Herr Meier, danke.", document.Range.Text)

    Dim book As Object = MiraRex.RunningObjects.GetObject(, "Excel.Application").Workbooks.Open("Liste.xlsx")
    Dim sheet As Object = book.Worksheets.Item(1)
    sheet.Cells(1, 1) = "{Besuche}"
    sheet.Cells(1, 2) = "Kunde: {Kunde}"
    sheet.PageSetup.CenterHeader = "Liste für {Kunde}"
    book.Names.Add(New OfficeStandIns.ExcelName("Kunde", sheet.Cells(2, 1)))
    args = New FillDocumentArgs("Liste.xlsx", values)
    Assert.True(filler("xlsx").FillDocument(args))
    Assert.Equal(12, sheet.Cells(1, 1).Value)
    Assert.Equal("Kunde: Meier", sheet.Cells(1, 2).Value)
    Assert.Equal("Liste für Meier", sheet.PageSetup.CenterHeader)
    Assert.Equal("Meier", sheet.Cells(2, 1).Value)

    args = New FillDocumentArgs("Angebot.msg", values)
    Assert.True(filler("msg").FillDocument(args))
    Dim mail As Object = MiraRex.RunningObjects.GetObject(, "Outlook.Application").Items(0)
    Assert.Equal("Angebot.msg", mail.TemplatePath)
    Assert.True(mail.IsDisplayed)
    completer.MainForm.Close()
  End Sub

End Class
