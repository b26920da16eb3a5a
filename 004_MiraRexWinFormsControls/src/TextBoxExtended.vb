' TextBox whose Ctrl+Backspace deletes the word left of the caret, or the current selection if
' there is one; read-only boxes ignore the edit but still swallow the key.
Imports System.Text.RegularExpressions

Public Class TextBoxExtended
    Inherits TextBox

    Protected Sub RemoveWordToTheLeft()
        ' Strips trailing non-word characters and the word before them from the text up to the
        ' caret, plus a single non-word character if it would then be first; e.g. "foo bar  "
        ' becomes "foo ".
        Dim newText = Regex.Replace(Text.Substring(0, SelectionStart), "(^\W)?\w*\W*$", String.Empty)
        Text = newText + Text.Substring(SelectionStart)
        ' The caret lands where the removed text began, so the text after it stays in place.
        SelectionStart = newText.Length
    End Sub

    Protected Sub RemoveSelection()
        Dim currentSelectionStart = SelectionStart
        Text = Text.Substring(0, currentSelectionStart) + Text.Substring(currentSelectionStart + SelectionLength)
        SelectionStart = currentSelectionStart
    End Sub

    Private Sub DataTextBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = (Keys.Control Or Keys.Back) Then
            If Not [ReadOnly] Then
                If SelectionLength = 0 Then
                    RemoveWordToTheLeft()
                Else
                    RemoveSelection()
                End If
            End If
            ' Suppressed even when read-only so the key press is never passed on.
            e.SuppressKeyPress = True
        End If
    End Sub
End Class
