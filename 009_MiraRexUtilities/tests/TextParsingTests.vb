Imports MiraRex.Utilities
Imports MiraRex.Utilities.Compiler
Imports MiraRex.Utilities.DirectoryServices
Imports MiraRex.Utilities.StringHandling
Imports Xunit

Public Class TextParsingTests

  <Fact>
  Public Sub LdapPathIsSplitIntoPartsWithEscapes()
    ' "\," is a comma inside a value, and "\26" is a hex escape that the expected values show as
    ' "&".
    Dim parts As LdapPathPartCollection = LdapPathPartCollection.Parse("CN=Doe\, John,OU=R\26D,DC=example,DC=com")
    Assert.Equal({"CN", "OU", "DC", "DC"}, parts.Select(Function(part) part.Kind))
    Assert.Equal({"Doe, John", "R&D", "example", "com"}, parts.Select(Function(part) part.Value))
    ' A space after a separating comma is expected to raise ArgumentException, and an empty value
    ' PropertyNullException.
    Assert.Throws(Of ArgumentException)(Sub() LdapPathPartCollection.Parse("CN=a, OU=b"))
    Assert.Throws(Of PropertyNullException)(Sub() LdapPathPartCollection.Parse("CN="))
  End Sub

  <Fact>
  Public Sub CsvReaderReadsQuotedValuesRowByRow()
    ' Inside quotes ";" is data and a doubled quote stands for one, so the field "b;""c""" reads
    ' as b;"c".
    Dim reader As New CsvReader(New IO.StringReader("a;""b;""""c"""""";d" & vbCrLf & "1;2"), ";"c, vbCrLf, """"c)
    Assert.Equal({"a", "b;""c""", "d"}, reader.ReadLineValues().Cast(Of String)())
    Assert.Equal({"1", "2"}, reader.ReadLineValues().Cast(Of String)())
    ' Once the rows run out, ReadLineValues returns Nothing.
    Assert.Null(reader.ReadLineValues())
  End Sub

  <Fact>
  Public Sub CsvReaderGoesOnAfterABlankLine()
    ' The empty line is skipped rather than returned as an empty row, and the trailing line break
    ' yields no extra row.
    Dim reader As New CsvReader(New IO.StringReader("a;b" & vbCrLf & vbCrLf & "c" & vbCrLf), ";"c, vbCrLf, """"c)
    Assert.Equal({"a", "b"}, reader.ReadLineValues().Cast(Of String)())
    Assert.Equal({"c"}, reader.ReadLineValues().Cast(Of String)())
    Assert.Null(reader.ReadLineValues())
  End Sub

  <Fact>
  Public Sub FixedLengthFieldsAreReadInTurn()
    ' Fields are read left to right: five characters "ABC  " trimmed to "ABC", then "00042" as 42,
    ' one space, and eight characters as year, month and day.
    Dim parser As New FixedLengthFieldParser("ABC  00042 20240131")
    Assert.Equal("ABC", parser.GetString(5))
    Assert.Equal(42, parser.GetInteger(5))
    Assert.Equal(" "c, parser.GetChar())
    Assert.Equal(New Date(2024, 1, 31), parser.GetDateYYYYMMDD())
    Assert.True(parser.AtEnd)
    ' Reading past the end throws. "500" is expected to fail against the further arguments 0 and
    ' 100.
    Assert.Throws(Of FixedLengthFieldFormatException)(Sub() parser.GetChar())
    Assert.Throws(Of FixedLengthFieldFormatException)(Sub() Call New FixedLengthFieldParser("500").GetInteger(3, 0, 100))
  End Sub

  <Fact>
  Public Sub ParserSplitsTextIntoSymbols()
    Dim parser As New Parser(New StringReader("name = -12 'a b'"))
    ' IdentifierFinder(True) turns "name" into "NAME", IntegerFinder takes "-12" with its sign,
    ' StringFinder drops the quotes and SymbolFinder yields "=" as a Char.
    parser.ElementFinders.Add(New IdentifierFinder(True))
    parser.ElementFinders.Add(New IntegerFinder())
    parser.ElementFinders.Add(New StringFinder("'"c))
    parser.ElementFinders.Add(New SymbolFinder())
    Dim found As New List(Of Object)
    While parser.NextSymbol()
      found.Add(parser.FoundElement)
    End While
    Assert.Equal(New Object() {"NAME", "="c, -12, "a b"}, found.ToArray())
    ' True once all the input has been used.
    Assert.True(parser.EndExpected())

    Dim broken As New Parser(New StringReader("- x"))
    broken.ElementFinders.Add(New IntegerFinder())
    ' With only an integer finder, a "-" followed by a space is no number, so NextSymbol fails and
    ' LastErrorMessage holds the German "digit expected".
    Assert.False(broken.NextSymbol())
    Assert.Equal("Ziffer erwartet.", broken.LastErrorMessage)
  End Sub

  <Fact>
  Public Sub SubstringReplacerKeepsTheTextAroundTheMatch()
    ' Only the matched "-" is replaced, and the 5s around it stay. In the next case the first flag
    ' is True and "GMBH" matches "gmbh".
    Assert.Equal("5 bis 5", New SubstringReplacer({"-"}, " bis ", False, False, True).ProcessString("5-5"))
    Assert.Equal("Muster GmbH, Köln", New SubstringReplacer({"GMBH"}, "GmbH", True, False, False).ProcessString("Muster gmbh, Köln"))
  End Sub

End Class
