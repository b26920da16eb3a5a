Imports Xunit

Public Class DBNumericUpDownTests

    <Fact>
    Public Sub AnEmptyBoxIsDBNullAndEachChangeIsReportedOnce()
        Dim box As New DBNumericUpDown With {.Maximum = 100}
        Using f = Host(box)
            Dim changes As Integer
            AddHandler box.DBValueChanged, Sub() changes += 1
            ' Going from a number to DBNull raises the first change and empties the box.
            box.DBValue = DBNull.Value
            Assert.Equal("", box.Text)
            ' The number under the empty box stays 0, so only the null flag changes.
            box.DBValue = 0
            Assert.Equal("0", box.Text)
            ' The second change is raised explicitly, since the number 0 under the box stays the
            ' same and ValueChanged stays silent.
            Assert.Equal(2, changes)

            box.Text = ""
            ' Validation turns the empty text into DBNull (change 3); "42" then differs from the 0
            ' underneath, so ValueChanged reports change 4.
            f.ValidateChildren()
            Assert.Equal(DBNull.Value, box.DBValue)
            box.Text = "42"
            f.ValidateChildren()
            Assert.Equal(42D, box.DBValue)
            Assert.Equal(4, changes)
        End Using
    End Sub

End Class
