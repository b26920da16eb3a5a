Imports Xunit

Public Class TextBoxTests

    <Fact>
    Public Sub RestrictedTextBoxRefusesOtherCharactersAndFillsOnValidation()
        ' "?" is both a valid character and the fill character. MaxLength 6 sets the length that
        ' filling pads up to.
        Dim box As New RestrictedTextBox With {.ValidCharacters = "0123456789?", .FillCharacter = "?"c, .MaxLength = 6}
        Using f = Host(box)
            Dim letter As New KeyPressEventArgs("a"c)
            Raise(box, "OnKeyPress", letter)
            ' Handled set to True means the key press is refused.
            Assert.True(letter.Handled)
            Dim digit As New KeyPressEventArgs("5"c)
            Raise(box, "OnKeyPress", digit)
            Assert.False(digit.Handled)

            box.Text = "12"
            ' Validation pads "12" with four "?" characters up to MaxLength 6.
            f.ValidateChildren()
            Assert.Equal("12????", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub TextBoxExtendedDeletesTheWordLeftOfTheCursorOnCtrlBackspace()
        Dim box As New TextBoxExtended With {.Text = "foo bar  baz"}
        Using f = Host(box)
            ' Position 9 lies just after "foo bar  " (which ends in two spaces) and before "baz".
            box.SelectionStart = 9
            Raise(box, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.Back))
            ' Ctrl+Backspace removes "bar" together with its two trailing spaces, leaving "foo "
            ' plus "baz" with the cursor at 4.
            Assert.Equal("foo baz", box.Text)
            Assert.Equal(4, box.SelectionStart)
        End Using
    End Sub

End Class
