Imports System.IO
Imports Xunit

Public Class StoreTests

    <Fact>
    Public Sub SampleFileIsWhatStoreSavesOfTheSampleRun()
        ' GetTempFileName creates an empty file, which WriteRun opens with FileMode.Create and
        ' overwrites.
        Dim fileName As String = Path.GetTempFileName()
        Try
            SampleFile.Build(fileName)
            ' With MIRAREX_WRITE_SAMPLE set to 1, the sample is replaced by the fresh build before
            ' the comparison, so the assertion then passes.
            If Environment.GetEnvironmentVariable("MIRAREX_WRITE_SAMPLE") = "1" Then File.Copy(fileName, SampleFile.SamplePath, True)
            Assert.Equal(File.ReadAllBytes(SampleFile.SamplePath), File.ReadAllBytes(fileName))
        Finally
            File.Delete(fileName)
        End Try
    End Sub

End Class
