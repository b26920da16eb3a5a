' STAND-IN: replaces the web service of SQL Server Reporting Services (the report server), which
' can't be had here. It keeps the published report definitions as files in a local folder, one
' folder per server (under the user's local application data, "ReportServerStandIn\<host>"), and
' answers from there. Only the members that 006 calls are present.

Imports System.IO

Public Class ReportingService

  Private ReadOnly myRootFolder As String

  Public Sub New(ByVal url As Uri)
    If url Is Nothing Then Throw New ArgumentNullException("url")
    myRootFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ReportServerStandIn", url.Host)
  End Sub

  ''' <summary>The file that holds the report of the given server path, such as "/Sales/Orders".</summary>
  Private Function GetFileName(ByVal reportPath As String) As String
    Dim parts() As String = reportPath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
    If parts.Length = 0 Then Throw New ArgumentException("Kein Berichtspfad angegeben.", "reportPath")
    Return Path.Combine(myRootFolder, String.Join(Path.DirectorySeparatorChar, parts) & ".rdl")
  End Function

  ''' <summary>Publishes a report definition under the parent folder; the folder is created where it is missing.</summary>
  Public Sub CreateReport(ByVal report As String, ByVal parent As String, ByVal overwrite As Boolean, ByVal definition As Byte())
    If String.IsNullOrEmpty(report) Then Throw New ArgumentNullException("report")
    If definition Is Nothing Then Throw New ArgumentNullException("definition")
    Dim fileName As String = GetFileName(parent & "/" & report)
    If Not overwrite AndAlso File.Exists(fileName) Then
      Throw New InvalidOperationException(String.Format("Der Bericht {0} ist bereits vorhanden.", report))
    End If
    Directory.CreateDirectory(Path.GetDirectoryName(fileName))
    File.WriteAllBytes(fileName, definition)
  End Sub

  ''' <summary>The definition of a published report; FileNotFoundException where there is none.</summary>
  Public Function GetReportDefinition(ByVal reportPath As String) As Byte()
    Dim fileName As String = GetFileName(reportPath)
    If Not File.Exists(fileName) Then Throw New FileNotFoundException(String.Format("Der Bericht {0} ist nicht vorhanden.", reportPath), fileName)
    Return File.ReadAllBytes(fileName)
  End Function

End Class
