<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataFormPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected WithEvents cMainPanel As System.Windows.Forms.Panel
    Protected WithEvents cLabel As System.Windows.Forms.Label
    Friend WithEvents CtlToolTip As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cMainPanel = New System.Windows.Forms.Panel()
        Me.cPanel = New System.Windows.Forms.Panel()
        Me.cLabel = New System.Windows.Forms.Label()
        Me.CtlToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cMainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cMainPanel
        '
        Me.cMainPanel.Controls.Add(Me.cPanel)
        Me.cMainPanel.Controls.Add(Me.cLabel)
        Me.cMainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cMainPanel.Location = New System.Drawing.Point(0, 0)
        Me.cMainPanel.Name = "cMainPanel"
        Me.cMainPanel.Size = New System.Drawing.Size(304, 256)
        Me.cMainPanel.TabIndex = 0
        '
        'cPanel
        '
        Me.cPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cPanel.Location = New System.Drawing.Point(0, 23)
        Me.cPanel.Name = "cPanel"
        Me.cPanel.Size = New System.Drawing.Size(304, 233)
        Me.cPanel.TabIndex = 1
        '
        'cLabel
        '
        Me.cLabel.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.cLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.cLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cLabel.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cLabel.Location = New System.Drawing.Point(0, 0)
        Me.cLabel.Name = "cLabel"
        Me.cLabel.Size = New System.Drawing.Size(304, 23)
        Me.cLabel.TabIndex = 0
        Me.cLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DataFormPanel
        '
        Me.Controls.Add(Me.cMainPanel)
        Me.Name = "DataFormPanel"
        Me.Size = New System.Drawing.Size(304, 256)
        Me.cMainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        '
        'CtlToolTip
        '
        Me.CtlToolTip.AutoPopDelay = 30000

    End Sub
    Protected WithEvents cPanel As System.Windows.Forms.Panel

End Class
