Imports Xunit

Public Class RepeatButtonTests

    <Fact>
    Public Sub RepeatsClickWhileHeldAndStopsOnRelease()
        Dim button As New RepeatButton
        Using f = Host(button)
            Dim clicks As Integer
            AddHandler button.Click, Sub() clicks += 1
            Raise(button, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Assert.Equal(1, clicks)
            Pump(900)
            ' The click that the release itself raises comes before MouseUp, and it is swallowed.
            Raise(button, "OnClick", EventArgs.Empty)
            Raise(button, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Dim held As Integer = clicks
            Assert.True(held >= 3, "clicks while held: " & held)
            ' No timer clicks follow.
            Pump(400)
            Assert.Equal(held, clicks)

            ' Released off the button, the press raises no click of its own, so the next one (here from
            ' the keyboard) counts.
            Raise(button, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Raise(button, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 500, 5, 0))
            Raise(button, "OnClick", EventArgs.Empty)
            Assert.Equal(held + 2, clicks)
        End Using
    End Sub

End Class
