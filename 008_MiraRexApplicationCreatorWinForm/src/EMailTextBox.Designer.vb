<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EmailTextBox
    Inherits MiraRex.WinForms.Controls.ReferenceBox

    Private components As System.ComponentModel.IContainer
    Friend WithEvents CDataTextBox As MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(EmailTextBox))
        Me.CDataTextBox = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
        Me.cPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cSearch
        '
        Me.cSearch.Location = New System.Drawing.Point(192, 0)
        '
        'cPanel
        '
        Me.cPanel.Controls.Add(Me.CDataTextBox)
        Me.cPanel.Size = New System.Drawing.Size(192, 24)
        '
        'cBrowse
        '
        Me.cBrowse.Font = New System.Drawing.Font("Wingdings", 9.0!)
        Me.cBrowse.Text = "+"
        Me.cToolTip.SetToolTip(Me.cBrowse, "E-Mail schreiben")
        '
        'CDataTextBox
        '
        Me.CDataTextBox.DatabaseValue = resources.GetObject("CDataTextBox.DatabaseValue")
        Me.CDataTextBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CDataTextBox.Field = Nothing
        Me.CDataTextBox.Location = New System.Drawing.Point(0, 0)
        Me.CDataTextBox.Name = "CDataTextBox"
        Me.CDataTextBox.NoEdit = False
        Me.CDataTextBox.Size = New System.Drawing.Size(192, 22)
        Me.CDataTextBox.TabIndex = 0
        '
        'EMailTextBox
        '
        Me.BrowseEnabled = False
        Me.BrowseSymbol = MiraRex.WinForms.Controls.ReferenceBox.BrowseSymbolStyle.Mail
        Me.Name = "EMailTextBox"
        Me.SearchEnabled = False
        Me.SearchVisible = False
        Me.cPanel.ResumeLayout(False)
        Me.cPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
