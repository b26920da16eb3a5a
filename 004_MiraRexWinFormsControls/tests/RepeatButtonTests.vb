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
            Raise(button, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
            Dim held As Integer = clicks
            Assert.True(held >= 3, "clicks while held: " & held)
            ' The click that the release itself raises is swallowed, and no timer clicks follow.
            Raise(button, "OnClick", EventArgs.Empty)
            Pump(400)
            Assert.Equal(held, clicks)
        End Using
    End Sub

End Class
