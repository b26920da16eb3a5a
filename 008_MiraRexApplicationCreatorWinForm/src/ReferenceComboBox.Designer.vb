Partial Class ReferenceComboBox
    Inherits MiraRex.ApplicationCreator.WinForms.ReferenceBoxBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            RemoveHandler System.Windows.Forms.Application.Idle, AddressOf ApplicationIdleHandler
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Friend WithEvents cCombo As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cCombo = New System.Windows.Forms.ComboBox
        Me.cPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cSearch
        '
        Me.cSearch.Font = New System.Drawing.Font("Webdings", 10.0!)
        Me.cSearch.Location = New System.Drawing.Point(192, 0)
        Me.cSearch.Name = "cSearch"
        Me.cSearch.Text = "L"
        Me.cToolTip.SetToolTip(Me.cSearch, "Suchen (Strg+O)")
        '
        'cClear
        '
        Me.cClear.Name = "cClear"
        '
        'cPanel
        '
        Me.cPanel.Controls.Add(Me.cCombo)
        Me.cPanel.Name = "cPanel"
        Me.cPanel.Size = New System.Drawing.Size(192, 24)
        '
        'cBrowse
        '
        Me.cBrowse.Name = "cBrowse"
        Me.cToolTip.SetToolTip(Me.cBrowse, "Datensatz anzeigen (Strg+E)")
        '
        'cCombo
        '
        Me.cCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cCombo.Location = New System.Drawing.Point(0, 0)
        Me.cCombo.Name = "cCombo"
        Me.cCombo.Size = New System.Drawing.Size(192, 24)
        Me.cCombo.TabIndex = 0
        '
        'ReferenceComboBox
        '
        Me.Name = "ReferenceComboBox"
        Me.SearchEnabled = False
        Me.SearchVisible = False
        Me.cPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
