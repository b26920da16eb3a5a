Imports Xunit

Public Class RowNavigatorTests

    <Fact>
    Public Sub ButtonsAndTheNumberBoxAskToMoveAndShowThePosition()
        Dim navigator As New RowNavigator With {.Width = 400}
        Using f = Host(navigator)
            ' The navigator only asks to move. This handler grants every request by setting
            ' RowNumber to the target.
            AddHandler navigator.MoveToRow, Sub(s, e) navigator.RowNumber = e.TargetRowNumber
            ' RowNumber counts from 0 while the box shows it from 1: row 0 of 5 appears as "1".
            navigator.SetRowCountAndNumber(5, 0)
            Dim number = Find(Of TextBox)(navigator, "cTxtRowNumber")
            Assert.Equal("1", number.Text)
            ' On the first row the move-previous button is disabled.
            Assert.False(Find(Of Button)(navigator, "cBtnMovePrevious").Enabled)

            Find(Of Button)(navigator, "cBtnMoveNext").PerformClick()
            Assert.Equal(1, navigator.RowNumber)
            Assert.Equal("2", number.Text)

            number.Text = "5"
            ' Enter in the number box takes the typed "5" as row index 4.
            Raise(number, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal(4, navigator.RowNumber)
            ' The count box shows the total with the leading text " von ".
            Assert.Equal(" von 5", Find(Of TextBox)(navigator, "cTxtRowCount").Text)
            Assert.False(Find(Of Button)(navigator, "cBtnMoveLast").Enabled)
            Assert.True(Find(Of Button)(navigator, "cBtnMoveFirst").Enabled)

            ' Losing the current (last) row goes back to the first one.
            navigator.RowCount = 4
            ' After the count drops to 4, rows 0 to 3 remain and row 4 is gone, so RowNumber falls
            ' back to 0 and the box shows "1".
            Assert.Equal(0, navigator.RowNumber)
            Assert.Equal("1", number.Text)

            ' From a thousand rows on, the box shows the number grouped, and Enter takes it so.
            navigator.SetRowCountAndNumber(1500, 0)
            ' N0 formats 1234 with the current culture's group separator, for example "1,234" or
            ' "1.234". Enter must still read it as 1234, which is row 1233.
            number.Text = String.Format("{0:N0}", 1234)
            Raise(number, "OnKeyDown", New KeyEventArgs(Keys.Enter))
            Assert.Equal(1233, navigator.RowNumber)
        End Using
    End Sub

End Class
