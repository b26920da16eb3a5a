<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataFormSplitter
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

    Protected WithEvents cPanel1 As DataFormPanel
    Protected WithEvents cSplitter As System.Windows.Forms.Splitter
    Protected WithEvents cPanel2 As DataFormPanel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cPanel1 = New MiraRex.ApplicationCreator.WinForms.DataFormPanel()
        Me.cSplitter = New System.Windows.Forms.Splitter()
        Me.cPanel2 = New MiraRex.ApplicationCreator.WinForms.DataFormPanel()
        Me.SuspendLayout()
        '
        'cPanel1
        '
        Me.cPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.cPanel1.Location = New System.Drawing.Point(0, 0)
        Me.cPanel1.Name = "cPanel1"
        Me.cPanel1.Size = New System.Drawing.Size(512, 150)
        Me.cPanel1.TabIndex = 0
        Me.cPanel1.TextVisible = True
        '
        'cSplitter
        '
        Me.cSplitter.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.cSplitter.Dock = System.Windows.Forms.DockStyle.Top
        Me.cSplitter.Location = New System.Drawing.Point(0, 150)
        Me.cSplitter.Name = "cSplitter"
        Me.cSplitter.Size = New System.Drawing.Size(512, 3)
        Me.cSplitter.TabIndex = 1
        Me.cSplitter.TabStop = False
        '
        'cPanel2
        '
        Me.cPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cPanel2.Location = New System.Drawing.Point(0, 153)
        Me.cPanel2.Name = "cPanel2"
        Me.cPanel2.Size = New System.Drawing.Size(512, 239)
        Me.cPanel2.TabIndex = 2
        Me.cPanel2.TextVisible = True
        '
        'DataFormSplitter
        '
        Me.Controls.Add(Me.cPanel2)
        Me.Controls.Add(Me.cSplitter)
        Me.Controls.Add(Me.cPanel1)
        Me.Name = "DataFormSplitter"
        Me.Size = New System.Drawing.Size(512, 392)
        Me.ResumeLayout(False)

    End Sub
End Class
