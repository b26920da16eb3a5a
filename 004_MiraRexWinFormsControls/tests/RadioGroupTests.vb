Imports Xunit

Public Class RadioGroupTests

    <Fact>
    Public Sub ValueFollowsTheCheckedButtonIntoTheBoundRow()
        Dim table As New DataTable
        ' The column is typed Object so that it can hold both an integer index and DBNull.
        table.Columns.Add("Choice", GetType(Object))
        table.Rows.Add(DBNull.Value)
        Dim group As New RadioGroup With {.Width = 300}
        group.StartLayout(True, False, False)
        ' The entries get indexes 0, 1 and 2 in the order they are added.
        Dim buttons = {group.AddEntry("a", "Ist", Nothing, Nothing), group.AddEntry("b", "Soll", "Plan", Nothing), group.AddEntry("c", "Keine", Nothing, Nothing)}
        group.FinishLayout()
        ' DBNullIndex 2 maps the third entry ("Keine") to DBNull in the bound column, and DBNull
        ' in the column back to that entry.
        group.DBNullIndex = 2
        ' SelectedDBIndex is the bound property, so the row receives the index, or DBNull for
        ' entry 2.
        group.DataBindings.Add("SelectedDBIndex", table, "Choice")
        Using f = Host(group)
            Dim changes As Integer
            AddHandler group.SelectedIndexChanged, Sub() changes += 1

            buttons(1).PerformClick()
            Assert.Equal(1, group.SelectedIndex)
            Assert.Equal(1, table.Rows(0)("Choice"))
            ' One click raises SelectedIndexChanged exactly once.
            Assert.Equal(1, changes)

            buttons(2).PerformClick()
            Assert.Equal(DBNull.Value, table.Rows(0)("Choice"))

            ' Setting SelectedDBIndex in code must move the check marks, so entry 0 is checked and
            ' entry 2 is not.
            group.SelectedDBIndex = 0
            Assert.True(buttons(0).Checked)
            Assert.False(buttons(2).Checked)

            ' After the index was set by code, a click on the entry clicked before is a change too.
            table.Rows(0)("Choice") = 0
            buttons(2).PerformClick()
            Assert.Equal(DBNull.Value, table.Rows(0)("Choice"))
        End Using
    End Sub

End Class
