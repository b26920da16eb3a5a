Imports Xunit

Public Class FullSelectLabelTests

    <Fact>
    Public Sub ClickAndMnemonicSelectAllOfTheTarget()
        ' The mnemonic character is "n", taken from "&Name:". TabIndex 0 makes nextBox (1) the
        ' next control in tab order, ahead of fixedBox (2).
        Dim label As New FullSelectLabel With {.Text = "&Name:", .FilledWithPoints = True, .TabIndex = 0}
        Dim nextBox As New TextBox With {.Text = "Meier", .TabIndex = 1, .Top = 30}
        Dim fixedBox As New TextBox With {.Text = "Müller", .TabIndex = 2, .Top = 60}
        Using f = Host(label, nextBox, fixedBox)
            ' Without a fixed target the label selects the next control in tab order.
            Raise(label, "OnClick", EventArgs.Empty)
            Assert.True(nextBox.Focused)
            ' 5 is the length of "Meier", so the click selects the whole text as well as moving
            ' the focus.
            Assert.Equal(5, nextBox.SelectionLength)

            label.FixedTargetControl = fixedBox
            ' ProcessMnemonic is non-public, so reflection calls it with 'n' and it must return
            ' True. Once FixedTargetControl is set, the target is fixedBox even though it comes
            ' later in tab order.
            Assert.True(CBool(label.GetType().GetMethod("ProcessMnemonic", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(label, {"n"c})))
            Assert.True(fixedBox.Focused)
            ' 6 is the length of "Müller", so the whole text of the fixed target is selected.
            Assert.Equal(6, fixedBox.SelectionLength)
        End Using
    End Sub

End Class
