Imports System.IO

''' <summary>
''' Publishes the report files (*.rdl) of a folder, each under its file name without extension.
''' The folder is "Reports" in the application's folder unless another is given.
''' </summary>
Public Class FileReportPublisher
  Inherits ReportPublisherBase

  Private ReadOnly myReportFiles As String()

  Public Sub New()
    Me.New(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Reports"))
  End Sub

  Public Sub New(ByVal reportsFolder As String)
    If String.IsNullOrEmpty(reportsFolder) Then Throw New ArgumentNullException("reportsFolder")
    ' A missing folder holds no reports.
    If Directory.Exists(reportsFolder) Then
      myReportFiles = Directory.GetFiles(reportsFolder, "*.rdl")
      Array.Sort(myReportFiles, StringComparer.OrdinalIgnoreCase)
    Else
      myReportFiles = New String() {}
    End If
  End Sub

  Public Overrides ReadOnly Property ReportCount() As Integer
    Get
      Return myReportFiles.Length
    End Get
  End Property

  Protected Overrides Function GetReportName(ByVal index As Integer) As String
    Return Path.GetFileNameWithoutExtension(myReportFiles(index))
  End Function

  Protected Overrides Function GetReportDefinition(ByVal index As Integer) As Byte()
    Return File.ReadAllBytes(myReportFiles(index))
  End Function

End Class
