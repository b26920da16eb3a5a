Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports MiraRex.ApplicationCreator

''' <summary>
''' The page set-up of a report, read from its definition (RDL) on the application's report server.
''' </summary>
Public Class ReportInformation

  ' RDL's own default page is 8.5in x 11in.
  Private Const DefaultPageWidthInMM As Double = 215.9
  Private Const DefaultPageHeightInMM As Double = 279.4

  Private myPageWidthInMM As Double
  Private myPageHeightInMM As Double

  Private Sub New(ByVal pageWidthInMM As Double, ByVal pageHeightInMM As Double)
    myPageWidthInMM = pageWidthInMM
    myPageHeightInMM = pageHeightInMM
  End Sub

  Public ReadOnly Property PageWidthInMM() As Double
    Get
      Return myPageWidthInMM
    End Get
  End Property

  Public ReadOnly Property PageHeightInMM() As Double
    Get
      Return myPageHeightInMM
    End Get
  End Property

  Public ReadOnly Property IsLandscape() As Boolean
    Get
      Return myPageWidthInMM > myPageHeightInMM
    End Get
  End Property

  ''' <summary>Reads the page set-up of the report that the procedure (Usage Report) stands for.</summary>
  Public Shared Function FromReportProcedure(ByVal procedure As Procedure) As ReportInformation
    If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
    Dim description As ApplicationDescription = procedure.Parent.Parent
    Dim server As New ReportServer.ReportingService(description.GetReportingServicesWebServiceUri())
    Dim definition As XDocument
    Using stream As New MemoryStream(server.GetReportDefinition(description.ReportingServicesFolder & procedure.ReportName))
      definition = XDocument.Load(stream)
    End Using
    Return New ReportInformation(
        ReadSizeInMM(definition, "PageWidth", DefaultPageWidthInMM),
        ReadSizeInMM(definition, "PageHeight", DefaultPageHeightInMM))
  End Function

  ''' <summary>Reads an RDL size such as "21cm", "8.5in", "297mm", "72pt" or "6pc" in millimetres.</summary>
  Private Shared Function ReadSizeInMM(ByVal definition As XDocument, ByVal elementName As String, ByVal defaultValue As Double) As Double
    Dim element As XElement = definition.Root.Descendants().FirstOrDefault(Function(e) e.Name.LocalName = elementName)
    If element Is Nothing Then Return defaultValue
    Dim match As Match = Regex.Match(element.Value.Trim(), "^([0-9]*\.?[0-9]+)\s*(in|cm|mm|pt|pc)$")
    If Not match.Success Then Throw New FormatException(String.Format("Ungültige Größenangabe {0}: {1}", elementName, element.Value))
    Dim value As Double = Double.Parse(match.Groups(1).Value, CultureInfo.InvariantCulture)
    Select Case match.Groups(2).Value
      Case "in" : Return value * 25.4
      Case "cm" : Return value * 10
      Case "pt" : Return value * 25.4 / 72
      Case "pc" : Return value * 25.4 / 6
      Case Else : Return value
    End Select
  End Function

End Class
