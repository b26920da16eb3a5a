Imports Xunit

Public Class MdiManagerToolStripTests

    <Fact>
    Public Sub ListsTheVisibleMdiChildren()
        Dim strip As New MdiManagerToolStrip
        Using parent = Host(strip)
            ' IsMdiContainer is set on the already shown host form before any child is given it as
            ' MdiParent.
            parent.IsMdiContainer = True
            Dim first As New Form With {.Text = "Erste", .MdiParent = parent}
            Dim second As New Form With {.Text = "Zweite", .MdiParent = parent}
            first.Show()
            second.Show()
            ' The strip is linked only after both children are shown, so it must build buttons for
            ' children that already exist.
            strip.ManagedMdiParent = parent

            Dim captions = strip.Items.OfType(Of MdiManagerToolStrip.MdiChildToolStripButton)().Select(Function(b) b.Text).ToArray()
            ' The expected captions follow the order in which the children were shown.
            Assert.Equal({"Erste", "Zweite"}, captions)

            second.Close()
            ' Closing a child removes its button without ManagedMdiParent being set again.
            Assert.Single(strip.Items.OfType(Of MdiManagerToolStrip.MdiChildToolStripButton)())

            ' A strip that manages no window any more shows no buttons.
            strip.ManagedMdiParent = Nothing
            Assert.Empty(strip.Items.OfType(Of MdiManagerToolStrip.MdiChildToolStripButton)())
        End Using
    End Sub

End Class
