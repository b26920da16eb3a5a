Imports MiraRex.Utilities
Imports Xunit

Public Class MiscellaneousTests

  <Fact>
  Public Sub HtmlDocumenterWritesAnEncodedDocument()
    ' The title and headings come out HTML-encoded: "&" as "&amp;", "<" as "&lt;" and ">" as
    ' "&gt;".
    Dim doc As New HtmlDocumenter("Tables & Fields")
    doc.Heading("A<B")
    ' This moves the next Heading from h1 to h2.
    doc.IncreaseHeadingLevel()
    doc.Heading("Sub")
    doc.Paragraph("x > y")
    doc.ListBegin()
    doc.ListEntry("one")
    doc.ListEnd()
    doc.Finish()
    Dim html As String = doc.GetHtml()
    Assert.Contains("<title>Tables &amp; Fields</title>", html)
    Assert.Contains("<h1>A&lt;B</h1>", html)
    Assert.Contains("<h2>Sub</h2>", html)
    Assert.Contains("<p>x &gt; y</p>", html)
    Assert.Contains("<li>one", html)
    Assert.EndsWith("</body></html>", html)
    ' A fresh documenter is expected to be at its lowest heading level, so decreasing it throws.
    Assert.Throws(Of InvalidOperationException)(Sub() Call New HtmlDocumenter("t").DecreaseHeadingLevel())
  End Sub

  <Fact>
  Public Sub RemainingTimeIsUnknownAtFirstAndRatiosAreClamped()
    ' The ratio is done/total kept within 0 to 1: 30/120 = 0.25, and 130/120 is capped at 1.
    Assert.Equal(0.25F, RemainingTimeEstimater.GetCompletionRatio(30, 120))
    Assert.Equal(1.0F, RemainingTimeEstimater.GetCompletionRatio(130, 120))
    Assert.Equal(0.0F, RemainingTimeEstimater.GetCompletionRatio(0, 120))
    Dim estimater As New RemainingTimeEstimater()
    estimater.Start()
    ' Straight after Start there is no estimate yet, so the indexer gives TimeSpan.MaxValue and
    ' the text is empty.
    Assert.Equal(TimeSpan.MaxValue, estimater(0.5F))
    Assert.Equal(String.Empty, estimater.RemainingTimeText(0.5F))
  End Sub

  <Fact>
  Public Sub RemainingAndFinishTimeAreEstimatedAfterFiveSeconds()
    Dim estimater As New RemainingTimeEstimater()
    Dim finishOnly As New RemainingTimeEstimater()
    ' No Start is called here, so the test relies on construction alone to start the clock.
    Threading.Thread.Sleep(5100)
    ' A quarter done after about 5.1 s projects 5.1 × 3 ≈ 15.3 s still to go, inside the accepted
    ' 15 to 20.
    Assert.InRange(estimater(0.25F).TotalSeconds, 15.0, 20.0)
    Assert.StartsWith("Fertig bis: ", finishOnly.GetCompleteText(0.01F, False, False, True))
  End Sub

  <Fact>
  Public Sub CryptoHelperDecryptsWhatItEncrypted()
    Dim secret As String = CryptoHelper.Encrypt("Kennwort ä")
    ' Two encryptions of the same text are expected to differ, yet each decrypts back. "ABC" is
    ' expected to be rejected with ArgumentException.
    Assert.NotEqual(secret, CryptoHelper.Encrypt("Kennwort ä"))
    Assert.Equal("Kennwort ä", CryptoHelper.Decrypt(secret))
    Assert.Throws(Of ArgumentException)(Sub() CryptoHelper.Decrypt("ABC"))
  End Sub

  <Fact>
  Public Sub PhoneNumberIsFormattedAndMadeDialable()
    ' The leading 0049 becomes +49, the "(0)" is dropped and the separators turn into single
    ' spaces. The dialable form keeps only "+" and digits.
    Dim number As PhoneNumber = PhoneNumber.Parse(" 0049 (0)89/1234-56 ")
    Assert.Equal("+49 89 1234 56", number.FormattedNumber)
    Assert.Equal("+4989123456", number.DialableNumber)
    Assert.Equal("089 123456", PhoneNumber.Parse("089  123456").FormattedNumber)
    ' Text with no number in it is kept as it stands, and its dialable number is empty.
    Dim note As PhoneNumber = PhoneNumber.Parse("ask Mr. Smith")
    Assert.Equal("ask Mr. Smith", note.FormattedNumber)
    Assert.Equal(String.Empty, note.DialableNumber)
  End Sub

  <Fact>
  Public Sub CrcGeneratorGivesTheCrc32CheckValue()
    Dim generator As New CrcGenerator()
    ' Accepting a byte before Reset checks that Reset restores the start state. The result must
    ' then be the standard CRC-32 check value for "123456789".
    generator.Accept(1)
    generator.Reset()
    For Each value As Byte In Text.Encoding.ASCII.GetBytes("123456789")
      generator.Accept(value)
    Next
    Assert.Equal(&HCBF43926UI, generator.Crc)
  End Sub

End Class
