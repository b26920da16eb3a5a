<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskPaneItemBaseCollectionControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CColumnFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'CColumnFlowLayoutPanel
        '
        Me.CColumnFlowLayoutPanel.AutoScroll = True
        Me.CColumnFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CColumnFlowLayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.CColumnFlowLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.CColumnFlowLayoutPanel.Name = "CColumnFlowLayoutPanel"
        Me.CColumnFlowLayoutPanel.Size = New System.Drawing.Size(17, 17)
        Me.CColumnFlowLayoutPanel.TabIndex = 0
        '
        'TaskPaneItemBaseCollectionControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.CColumnFlowLayoutPanel)
        Me.Name = "TaskPaneItemBaseCollectionControl"
        Me.Size = New System.Drawing.Size(17, 17)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CColumnFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel

End Class
