Imports Xunit

Public Class ButtonMenuTests

    <Fact>
    Public Sub DropsDownItsItemsAndReportsTheClickedOne()
        Dim menu As New ButtonMenu With {.Text = "Extras"}
        Using f = Host(menu)
            ' Clearing first rebuilds the list on each click; without it every click would add
            ' both items again.
            AddHandler menu.ButtonMenuDropDown, Sub()
                                                    menu.MenuItems.Clear()
                                                    menu.MenuItems.Add(New ToolStripMenuItem("Kopieren"))
                                                    menu.MenuItems.Add(New ToolStripMenuItem("Drucken"))
                                                End Sub
            Dim clicked As ButtonMenuItemClickedEventArgs = Nothing
            AddHandler menu.ButtonMenuItemClicked, Sub(s, e) clicked = e

            ' OnClick raises ButtonMenuDropDown first, so the menu already holds two items when it
            ' checks the count and shows itself.
            menu.PerformClick()
            Application.DoEvents()
            Assert.Equal(2, menu.MenuItems.Count)
            ' Each item's Owner is the button's context menu strip, so this shows the menu was
            ' dropped down.
            Assert.True(menu.MenuItems(0).Owner.Visible)

            ' A mouse click on an item raises its strip's ItemClicked (Mono's PerformClick does not).
            Raise(menu.MenuItems(1).Owner, "OnItemClicked", New ToolStripItemClickedEventArgs(menu.MenuItems(1)))
            ' The index comes from MenuItems.IndexOf of the clicked item, so the second item gives
            ' 1.
            Assert.Equal(1, clicked.Index)
            Assert.Same(menu.MenuItems(1), clicked.Item)
        End Using
    End Sub

End Class
