Imports System.Collections.Specialized
Imports System.IO
Imports System.Text
Imports Xunit

''' <summary>
''' CSV import into a DataAccessor row by row. CSV and DTAUS export and DataMigrator read and write
''' through a DataAccessor on a SQL Server connection and are not run here.
''' </summary>
Public Class DataTransferTests

  ''' <summary>An importer as an application writes one: each CSV row becomes a new contact.</summary>
  Private Class ContactImporter
    Inherits CsvFileDataImporterBase

    Public ReadOnly Accessor As DataAccessor = FieldRuleTests.ContactAccessor()

    Protected Overrides Sub ImportRow(values As StringCollection)
      Dim row As DataRow = Accessor.AddNewRow()
      row("ContactName") = values(0)
      row("EMail") = values(1)
      row("Phone") = values(2)
    End Sub
  End Class

  <Fact>
  Public Sub CsvImportReadsQuotedValuesIntoRowsAndNamesTheFailingLine()
    Dim fileName As String = Path.GetTempFileName()
    Try
      File.WriteAllText(fileName, "Name;E-Mail;Telefon" & vbCrLf &
                        "Muster;""Max Muster <max@example.com>"";+49 (0)30 1234567" & vbCrLf &
                        """Doe; """"JD"""" John"";john@example.com;030 987" & vbCrLf, Encoding.UTF8)
      Dim importer As New ContactImporter With {.FileNames = {fileName}}
      Dim started As New List(Of String)
      AddHandler importer.ActionStarted, Sub(sender, e) started.Add(e.Message)
      importer.ImportData()

      Assert.Equal({"Name", "E-Mail", "Telefon"}, importer.Headers.Cast(Of String)())
      Assert.Equal({"Beginne Import von " & fileName}, started)
      Dim rows As DataRowCollection = importer.Accessor.Data.Tables(0).Rows
      Assert.Equal(2, rows.Count)
      Assert.Equal("max@example.com", rows(0)("EMail"))
      Assert.Equal("+49 30 1234567", rows(0)("Phone"))
      Assert.Equal("Doe; ""JD"" John", rows(1)("ContactName"))

      File.AppendAllText(fileName, "Kurz;kurz@example.com" & vbCrLf)
      Dim failure As ImportException = Assert.Throws(Of ImportException)(Sub() importer.ImportData())
      Assert.StartsWith("Fehler bei Zeile 4: ", failure.Message)
      Assert.EndsWith(" beim Import von " & fileName, failure.Message)
    Finally
      File.Delete(fileName)
    End Try
  End Sub

End Class
