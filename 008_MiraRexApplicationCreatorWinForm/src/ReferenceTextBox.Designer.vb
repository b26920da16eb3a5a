Partial Class ReferenceTextBox

    Private components As System.ComponentModel.IContainer

    Protected WithEvents CText As MiraRex.WinForms.Controls.TextBoxExtended

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If ((Not (components) Is Nothing)) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CText = New MiraRex.WinForms.Controls.TextBoxExtended()
        Me.cPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cSearch
        '
        Me.cSearch.Font = New System.Drawing.Font("Webdings", 10.0!)
        Me.cSearch.Text = "L"
        Me.cToolTip.SetToolTip(Me.cSearch, "Suchen (Strg+O oder * auf dem numerischen Tastenfeld)")
        '
        'cPanel
        '
        Me.cPanel.Controls.Add(Me.CText)
        '
        'cBrowse
        '
        Me.cToolTip.SetToolTip(Me.cBrowse, "Datensatz anzeigen (Strg+E)")
        '
        'cText
        '
        Me.CText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CText.Location = New System.Drawing.Point(0, 0)
        Me.CText.Multiline = True
        Me.CText.Name = "cText"
        Me.CText.ReadOnly = True
        Me.CText.Size = New System.Drawing.Size(168, 24)
        Me.CText.TabIndex = 0
        '
        'ReferenceTextBox
        '
        Me.Name = "ReferenceTextBox"
        Me.cPanel.ResumeLayout(False)
        Me.cPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
