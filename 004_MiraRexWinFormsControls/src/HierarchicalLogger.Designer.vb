Partial Class HierarchicalLogger
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ctlTreeView = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'ctlTreeView
        '
        Me.ctlTreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlTreeView.ImageIndex = -1
        Me.ctlTreeView.Location = New System.Drawing.Point(0, 0)
        Me.ctlTreeView.Name = "ctlTreeView"
        Me.ctlTreeView.SelectedImageIndex = -1
        Me.ctlTreeView.Size = New System.Drawing.Size(150, 150)
        Me.ctlTreeView.TabIndex = 0
        '
        'HierarchicalLogger
        '
        Me.Controls.Add(Me.ctlTreeView)
        Me.Name = "HierarchicalLogger"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ctlTreeView As System.Windows.Forms.TreeView

End Class
