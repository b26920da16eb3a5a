Imports Xunit

Public Class RowMarkerTests

    <Fact>
    Public Sub ClickSelectsASavedRecordAndAsksToSaveAnEditedOne()
        Dim marker As New RowMarker With {.Size = New Size(20, 20)}
        Using f = Host(marker, New TextBox With {.Left = 40})
            Dim selected, saves As Integer
            AddHandler marker.SelectRecord, Sub() selected += 1
            ' The SaveData handler counts its calls and reports success through
            ' e.SavedSuccessfully.
            AddHandler marker.SaveData, Sub(s, e)
                                            saves += 1
                                            e.SavedSuccessfully = True
                                        End Sub
            ' The same left click at (5, 5), inside the 20×20 marker, is used for both presses.
            Dim click As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)

            Raise(marker, "OnMouseDown", click)
            ' From the initial state, a press marks the row and raises SelectRecord once.
            Assert.Equal(RowMarker.RowMarkerState.Marked, marker.State)
            Assert.Equal(1, selected)

            marker.State = RowMarker.RowMarkerState.Edited
            ' In the Edited state a press raises SaveData instead of SelectRecord, so selected
            ' stays at 1 while saves becomes 1.
            Raise(marker, "OnMouseDown", click)
            Assert.Equal(1, saves)
            Assert.Equal(1, selected)
            ' Saving leaves the state to the caller.
            Assert.Equal(RowMarker.RowMarkerState.Edited, marker.State)

            ' Its images come from RowMarker.resx.
            Using bmp As New Bitmap(20, 20)
                ' Drawing only has to succeed here. The bitmap is not inspected.
                marker.DrawToBitmap(bmp, New Rectangle(0, 0, 20, 20))
            End Using
        End Using
    End Sub

End Class
