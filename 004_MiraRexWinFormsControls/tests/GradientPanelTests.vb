Imports MiraRex.WinForms.StandardForms
Imports Xunit

Public Class GradientPanelTests

    <Fact>
    Public Sub PaintsFromBackColorToBackColor2WithVisualStyles()
        Dim panel As New GradientPanel With {.Size = New Size(50, 100), .BackColor = Color.Red}
        Using f = Host(panel)
            Dim changes As Integer
            ' The handler counts BackColor2Changed events. BackColor2 is set to the same colour
            ' twice, and the event must fire only the first time.
            AddHandler panel.BackColor2Changed, Sub() changes += 1
            panel.BackColor2 = Color.Blue
            panel.BackColor2 = Color.Blue
            Assert.Equal(1, changes)

            Using bmp As New Bitmap(50, 100)
                panel.DrawToBitmap(bmp, New Rectangle(0, 0, 50, 100))
                ' Both samples come from the middle column, one pixel in from the top and bottom
                ' edges of the 100-pixel height (y = 1 and y = 98).
                Dim top = bmp.GetPixel(25, 1), bottom = bmp.GetPixel(25, 98)
                ' The top row is close to BackColor (red) whether or not visual styles are on, so
                ' this check holds in both branches below.
                Assert.True(top.R > 200 AndAlso top.B < 50)
                ' Without visual styles (as under Mono) the panel is flat BackColor.
                If EnvironmentChecker.UseVisualStyles Then
                    Assert.True(bottom.B > 200 AndAlso bottom.R < 50)
                Else
                    Assert.Equal(top.ToArgb(), bottom.ToArgb())
                End If
            End Using
        End Using
    End Sub

End Class
