Imports Xunit

Public Class ReferenceBoxTests

    <Fact>
    Public Sub ReferenceBoxRaisesButtonClicksAndLaysOutVisibleButtons()
        ' The width of 240 and the horizontal button direction are the figures the layout checks
        ' at the end are measured against.
        Dim box As New ReferenceBox With {.Width = 240, .ButtonDirection = ReferenceBox.ButtonDirectionStyle.Horizontal}
        Using f = Host(box)
            ' Nothing to browse to yet.
            Assert.False(Find(Of Button)(box, "cBrowse").Enabled)
            Dim searched As Integer
            AddHandler box.SearchClicked, Sub() searched += 1
            Find(Of Button)(box, "cSearch").PerformClick()
            ' One click on cSearch raises SearchClicked once.
            Assert.Equal(1, searched)

            box.SearchEnabled = False
            Assert.False(Find(Of Button)(box, "cSearch").Enabled)

            ' Hiding cClear must lay out the remaining buttons again.
            box.ClearVisible = False
            Dim search = Find(Of Button)(box, "cSearch"), browse = Find(Of Button)(box, "cBrowse")
            ' With cClear hidden, the panel fills whatever the search and browse buttons leave of
            ' 240. If each button were 24 pixels wide, the panel would be 192 wide.
            Assert.Equal(240 - search.Width - browse.Width, Find(Of Panel)(box, "cPanel").Width)
            ' cBrowse is the rightmost button, and its right edge is at 240.
            Assert.Equal(240 - browse.Width, browse.Left)
        End Using
    End Sub

    <Fact>
    Public Sub FileNameBoxMapsEmptyToDBNullAndEnablesBrowseForAName()
        ' Save mode must switch the search symbol to Save, as checked next.
        Dim box As New FileNameBox With {.Mode = FileNameBox.FileMode.Save}
        Using f = Host(box)
            Assert.Equal(ReferenceBox.SearchSymbolStyle.Save, box.SearchSymbol)

            ' The value set through DBFileName appears unchanged as FileName, and a non-empty name
            ' enables cBrowse.
            box.DBFileName = "/tmp/report.txt"
            Assert.Equal("/tmp/report.txt", box.FileName)
            Assert.True(Find(Of Button)(box, "cBrowse").Enabled)

            Dim changes As Integer
            AddHandler box.DBFileNameChanged, Sub() changes += 1
            Find(Of Button)(box, "cClear").PerformClick()
            ' Clearing turns the empty name into DBNull.Value, not an empty string.
            Assert.Equal(DBNull.Value, box.DBFileName)
            ' The check is changes > 0 rather than exactly 1, so clearing may raise
            ' DBFileNameChanged more than once.
            Assert.True(changes > 0)
            Assert.False(Find(Of Button)(box, "cBrowse").Enabled)
        End Using
    End Sub

End Class
