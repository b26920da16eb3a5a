Imports MiraRex.Utilities
Imports Xunit

Public Class OfficeTests

  <Fact>
  Public Sub WordTextTyperTypesIntoTheRunningWord()
    Using typer As New MicrosoftWordTextTyper()
      typer.TypeText("Sehr geehrte Damen und Herren")
    End Using
    ' This reads the text back through RunningObjects.GetObject, which must return the same Word
    ' instance the typer used.
    Assert.Equal("Sehr geehrte Damen und Herren", MiraRex.RunningObjects.GetObject(, "Word.Application").Selection.Text)
  End Sub

End Class
