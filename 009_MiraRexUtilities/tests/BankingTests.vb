Imports System.IO
Imports System.Xml.Linq
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Banking
Imports MiraRex.Utilities.Banking.Dtaus
Imports Xunit

''' <summary>
''' Tests for the banking writers: a DTAUS file built record by record, both SEPA generators read
''' back as XML, and the IBAN and BIC checks.
''' </summary>
Public Class BankingTests

  <Fact>
  Public Sub DtausFileHasHeaderTransfersAndFooterWithTotals()
    Dim target As New StringWriter
    Dim generator As New DtausGenerator(target, DtausCurrency.Euro, 37040044, 532013000L, "Müller GmbH", DtausTransferType.UeberweisungsGutschrift)
    ' Asking for the footer before any header has been written must fail, so records have to be
    ' written header first.
    Assert.Throws(Of InvalidOperationException)(Sub() generator.WriteEFooterRecord())
    generator.WriteAHeaderRecord()
    generator.WriteCTransferRecord(50010517, 5407324931L, 12.34D, "Schäfer", "Rechnung 1")
    generator.WriteCTransferRecord(12030000, 202051L, 0.66D, "Meier", "Rechnung 2")
    generator.WriteEFooterRecord()
    Dim file As String = target.ToString()
    ' One 128-character header, two 256-character transfer records and one 128-character footer
    ' give 768 characters in all.
    Assert.Equal(128 + 2 * 256 + 128, file.Length)
    Assert.StartsWith("0128A", file)
    Assert.Equal("GK", file.Substring(5, 2))
    ' The ordering party's name comes out upper-cased, with the umlaut written as two letters.
    Assert.Contains("MUELLER GMBH", file)
    Assert.Contains("51000", file.Substring(128, 128))
    Assert.Equal(13D, generator.SumAmount)
    Dim footer As String = file.Substring(file.Length - 128)
    ' The footer carries the count of transfer records, 2, padded to seven digits.
    Assert.StartsWith("0128E     0000002", footer)
    ' 12.34 plus 0.66 gives 13.00, which the footer holds as 1300 hundredths padded with zeros.
    Assert.Contains("0000000001300", footer)
  End Sub

  ''' <summary>
  ''' Builds a direct debit whose mandate id is made from the amount, so charges with different
  ''' amounts get different ids.
  ''' </summary>
  Private Shared Function NewCharge(ByVal amount As Decimal, ByVal iban As String, ByVal bic As String) As SepaIncomingChargeTransaction
    Return New SepaIncomingChargeTransaction With {.InstructedAmountInEuro = amount, .MandateIdentification = "M-" & amount,
      .DateOfSignature = New Date(2013, 5, 1), .DebitorIban = iban, .DebitorBic = bic, .DebitorName = "Erika Mustermann & Co",
      .UnstructuredRemittance = "Beitrag"}
  End Function

  <Fact>
  Public Sub SepaDirectDebitIsWellFormedPain008WithSummedAmounts()
    Dim generator As New SepaIncomingChargeGenerator With {.InitiatingPartyName = "Verein", .PrivateIdentification = "DE98ZZZ09999999999",
      .CreditorName = "Verein", .CreditorIban = "DE89 3704 0044 0532 0130 00", .CreditorBic = "COBADEFFXXX",
      .RequestedCollectionDate = New Date(2013, 6, 1), .IsFirstCharge = True}
    ' This debtor has no BIC, which must come out as NOTPROVIDED under the debtor agent.
    generator.Transactions.Add(NewCharge(10.5D, "DE02 1203 0000 0000 2020 51", ""))
    generator.Transactions.Add(NewCharge(5D, "DE44500105175407324931", "INGDDEFFXXX"))
    Dim writer As New StringWriter
    generator.WriteSepaXml(writer)

    Dim document As XDocument = XDocument.Parse(writer.ToString())
    Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
    ' CtrlSum is 10.50 plus 5.00, written with a point and two decimals, as is each InstdAmt.
    Assert.Equal("15.50", document.Root.Element(ns + "CstmrDrctDbtInitn").Element(ns + "GrpHdr").Element(ns + "CtrlSum").Value)
    Assert.Equal("2", document.Descendants(ns + "NbOfTxs").First().Value)
    Assert.Equal("FRST", document.Descendants(ns + "SeqTp").Single().Value)
    Dim debits = document.Descendants(ns + "DrctDbtTxInf").ToList()
    Assert.Equal({"10.50", "5.00"}, debits.Select(Function(debit) debit.Element(ns + "InstdAmt").Value))
    Assert.Equal("NOTPROVIDED", debits(0).Element(ns + "DbtrAgt").Descendants(ns + "Id").Single().Value)
    ' The IBAN given with blanks is written without them.
    Assert.Equal("DE02120300000000202051", debits(0).Descendants(ns + "IBAN").Single().Value)
    ' The ampersand must be escaped in the XML; parsing it back gives the name unchanged.
    Assert.Equal("Erika Mustermann & Co", debits(0).Element(ns + "Dbtr").Value)

    ' This IBAN differs from a valid one only in its last digit, so its check digits fail; the
    ' fault shows when the XML is written, not when the transaction is added.
    generator.Transactions.Add(NewCharge(1D, "DE89370400440532013001", ""))
    Assert.Throws(Of PropertyValueException)(Sub() generator.WriteSepaXml(New StringWriter))
  End Sub

  <Fact>
  Public Sub SepaTransferIsWellFormedPain001AndRefusesBadValues()
    Dim generator As New SepaOutgoingTransferGenerator With {.InitiatingPartyName = "Firma", .DebitorName = "Firma",
      .DebitorIban = "DE89370400440532013000", .DebitorBic = "COBADEFFXXX", .RequestedExecutionDate = New Date(2013, 6, 3)}
    ' Writing with no transactions at all is refused.
    Assert.Throws(Of InvalidOperationException)(Sub() generator.WriteSepaXml(New StringWriter))
    generator.Transactions.Add(New SepaOutgoingTransferTransaction With {.CreditorName = "Lieferant <A>",
      .CreditorIban = "DE02120300000000202051", .CreditorBic = "BYLADEM1001", .InstructedAmountInEuro = 99.99D, .UnstructuredRemittance = "RE 4711"})
    generator.Transactions.Add(New SepaOutgoingTransferTransaction With {.CreditorName = "Handwerker",
      .CreditorIban = "DE44500105175407324931", .CreditorBic = "INGDDEFFXXX", .InstructedAmountInEuro = 0.01D})
    Dim writer As New StringWriter
    generator.WriteSepaXml(writer)

    Dim document As XDocument = XDocument.Parse(writer.ToString())
    Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
    ' 99.99 plus 0.01 makes the control sum 100.00.
    Assert.Equal("100.00", document.Descendants(ns + "GrpHdr").Single().Element(ns + "CtrlSum").Value)
    Assert.Equal({"99.99", "0.01"}, document.Descendants(ns + "InstdAmt").Select(Function(amount) amount.Value))
    Assert.Equal("Lieferant <A>", document.Descendants(ns + "Cdtr").First().Value)

    ' An amount of 0.001 is taken by the property without complaint but makes the next write fail,
    ' so values are checked at write time.
    generator.Transactions(1).InstructedAmountInEuro = 0.001D
    Assert.Throws(Of PropertyValueException)(Sub() generator.WriteSepaXml(New StringWriter))
    ' With the amount valid again, the four-letter BIC set next is the only fault left, and it
    ' alone must make the write fail.
    generator.Transactions(1).InstructedAmountInEuro = 1D
    generator.Transactions(1).CreditorBic = "INGD"
    Assert.Throws(Of PropertyValueException)(Sub() generator.WriteSepaXml(New StringWriter))
  End Sub

  <Fact>
  Public Sub SepaDatesAreGregorianUnderAnyCulture()
    ' The culture is saved so the Finally block can restore it for later tests on this thread.
    Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    ' Thai culture uses the Buddhist calendar by default, where 2013 reads as 2556, so a date
    ' formatted with the current culture would be wrong.
    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("th-TH")
    Try
      Dim charge As New SepaIncomingChargeGenerator With {.InitiatingPartyName = "Verein", .PrivateIdentification = "DE98ZZZ09999999999",
        .CreditorName = "Verein", .CreditorIban = "DE89370400440532013000", .CreditorBic = "COBADEFFXXX", .RequestedCollectionDate = New Date(2013, 6, 1)}
      charge.Transactions.Add(NewCharge(5D, "DE44500105175407324931", "INGDDEFFXXX"))
      Dim writer As New StringWriter
      charge.WriteSepaXml(writer)
      Dim document As XDocument = XDocument.Parse(writer.ToString())
      Dim ns As XNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.008.001.02"
      Assert.Equal("2013-06-01", document.Descendants(ns + "ReqdColltnDt").Single().Value)
      Assert.Equal("2013-05-01", document.Descendants(ns + "DtOfSgntr").Single().Value)
      ' The creation time stamp is checked only for its year, today's in the Gregorian calendar.
      Assert.StartsWith(Date.Today.ToString("yyyy", Globalization.CultureInfo.InvariantCulture), document.Descendants(ns + "CreDtTm").Single().Value)

      Dim transfer As New SepaOutgoingTransferGenerator With {.InitiatingPartyName = "Firma", .DebitorName = "Firma",
        .DebitorIban = "DE89370400440532013000", .DebitorBic = "COBADEFFXXX", .RequestedExecutionDate = New Date(2013, 6, 3)}
      transfer.Transactions.Add(New SepaOutgoingTransferTransaction With {.CreditorName = "Handwerker",
        .CreditorIban = "DE44500105175407324931", .CreditorBic = "INGDDEFFXXX", .InstructedAmountInEuro = 1D})
      writer = New StringWriter
      transfer.WriteSepaXml(writer)
      ns = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
      Assert.Equal("2013-06-03", XDocument.Parse(writer.ToString()).Descendants(ns + "ReqdExctnDt").Single().Value)
    Finally
      Threading.Thread.CurrentThread.CurrentCulture = culture
    End Try
  End Sub

  <Fact>
  Public Sub SepaHelperChecksIbanDigitsAndBicForm()
    Assert.True(SepaHelper.IsValidIban("DE89 3704 0044 0532 0130 00"))
    ' Changing the last digit of the valid IBAN above breaks its check digits; lower-case letters
    ' are refused too.
    Assert.False(SepaHelper.IsValidIban("DE89370400440532013001"))
    Assert.False(SepaHelper.IsValidIban("de89370400440532013000"))
    ' CreateIbanGerman takes the account number first and the bank code second.
    Assert.Equal("DE89370400440532013000", New SepaHelper().CreateIbanGerman("532013000", "37040044"))
    Assert.True(SepaHelper.IsValidBic("COBADEFF"))
    ' A BIC of eight characters passes, one of nine does not.
    Assert.False(SepaHelper.IsValidBic("COBADEFFX"))
  End Sub

End Class
