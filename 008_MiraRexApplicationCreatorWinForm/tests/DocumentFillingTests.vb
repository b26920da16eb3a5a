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

  ''' <summary>A picture, whose text frame Word refuses to read, and a text box after it.</summary>
  Public Class Picture
    Public ReadOnly Property TextFrame As Object
      Get
        Throw New Runtime.InteropServices.COMException("Dieses Objekt unterstützt keinen angefügten Text.")
      End Get
    End Property
  End Class

  Public Class TextBox
    Public ReadOnly Property TextFrame As TextBox = Me
    Public ReadOnly Property HasText As Boolean = True
    Public Property TextRange As Object
  End Class

  ''' <summary>
  ''' A picture in the document, such as a logo, does not stop the Word filler: the text box after it is
  ''' filled too, and the pass over the shapes reports its own time.
  ''' </summary>
  <Fact>
  Public Sub WordFillerFillsTextBoxAfterPicture()
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    completer.MainForm.Show()
    Dim values As New PlaceholderNameValueDictionary
    values.Add("Kunde", completer.ApplicationDescription.Database.Tables("Customer").Fields("CustomerName"), "Meier", "Meier")
    Dim word As Object = MiraRex.RunningObjects.GetObject(, "Word.Application")
    Dim boxText As Object = word.Documents.Open("Textfeld")
    boxText.Range.Text = "An {Kunde}"
    Dim box As New TextBox With {.TextRange = boxText.Range}
    Dim document As Object = word.Documents.Open("Logo.docx")
    document.Range.ShapeRange.Add(New Picture)
    document.Range.ShapeRange.Add(box)
    Dim args As New FillDocumentArgs("Logo.docx", values)
    Assert.True(New MicrosoftWordDocumentFiller().FillDocument(args))
    Assert.Equal("An Meier", boxText.Range.Text)
    Assert.Contains(args.DiagnosticMessages, Function(m) m.Text.StartsWith("Textfelder durchlaufen [V2FillShapeRangePlaceholders] dauerte"))
    completer.MainForm.Close()
  End Sub

End Class
