<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskPaneTitleItemControl
    Inherits MiraRex.ApplicationCreator.WinForms.TaskPaneItemControlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.components = New System.ComponentModel.Container
        Me.CTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.CTitle = New System.Windows.Forms.Label
        Me.CTaskPaneItemBaseCollectionControl = New MiraRex.ApplicationCreator.WinForms.TaskPaneItemBaseCollectionControl
        Me.CPictureBox = New System.Windows.Forms.PictureBox
        Me.CToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CTableLayoutPanel.SuspendLayout()
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CTableLayoutPanel
        '
        Me.CTableLayoutPanel.AutoSize = True
        Me.CTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CTableLayoutPanel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CTableLayoutPanel.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.CTableLayoutPanel.ColumnCount = 2
        Me.CTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CTableLayoutPanel.Controls.Add(Me.CTitle, 0, 1)
        Me.CTableLayoutPanel.Controls.Add(Me.CTaskPaneItemBaseCollectionControl, 0, 2)
        Me.CTableLayoutPanel.Controls.Add(Me.CPictureBox, 1, 1)
        Me.CTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.CTableLayoutPanel.Name = "CTableLayoutPanel"
        Me.CTableLayoutPanel.RowCount = 3
        Me.CTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 5.0!))
        Me.CTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTableLayoutPanel.Size = New System.Drawing.Size(83, 37)
        Me.CTableLayoutPanel.TabIndex = 0
        '
        'CTitle
        '
        Me.CTitle.AutoSize = True
        Me.CTitle.BackColor = System.Drawing.SystemColors.ControlDark
        Me.CTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CTitle.Location = New System.Drawing.Point(4, 7)
        Me.CTitle.Name = "CTitle"
        Me.CTitle.Padding = New System.Windows.Forms.Padding(2)
        Me.CTitle.Size = New System.Drawing.Size(54, 22)
        Me.CTitle.TabIndex = 0
        Me.CTitle.Text = "CTitle"
        '
        'CTaskPaneItemBaseCollectionControl
        '
        Me.CTaskPaneItemBaseCollectionControl.ApplicationCompleter = Nothing
        Me.CTaskPaneItemBaseCollectionControl.AutoSize = True
        Me.CTaskPaneItemBaseCollectionControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CTaskPaneItemBaseCollectionControl.BackColor = System.Drawing.SystemColors.Window
        Me.CTableLayoutPanel.SetColumnSpan(Me.CTaskPaneItemBaseCollectionControl, 2)
        Me.CTaskPaneItemBaseCollectionControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CTaskPaneItemBaseCollectionControl.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CTaskPaneItemBaseCollectionControl.Location = New System.Drawing.Point(4, 33)
        Me.CTaskPaneItemBaseCollectionControl.Name = "CTaskPaneItemBaseCollectionControl"
        Me.CTaskPaneItemBaseCollectionControl.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.CTaskPaneItemBaseCollectionControl.Size = New System.Drawing.Size(75, 1)
        Me.CTaskPaneItemBaseCollectionControl.TabIndex = 1
        '
        'CPictureBox
        '
        Me.CPictureBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CPictureBox.Location = New System.Drawing.Point(65, 10)
        Me.CPictureBox.Name = "CPictureBox"
        Me.CPictureBox.Size = New System.Drawing.Size(14, 16)
        Me.CPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.CPictureBox.TabIndex = 2
        Me.CPictureBox.TabStop = False
        '
        'TaskPaneTitleItemControl
        '
        Me.AutoSize = True
        Me.Controls.Add(Me.CTableLayoutPanel)
        Me.Name = "TaskPaneTitleItemControl"
        Me.Size = New System.Drawing.Size(83, 37)
        Me.CTableLayoutPanel.ResumeLayout(False)
        Me.CTableLayoutPanel.PerformLayout()
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CTitle As System.Windows.Forms.Label
    Friend WithEvents CTaskPaneItemBaseCollectionControl As MiraRex.ApplicationCreator.WinForms.TaskPaneItemBaseCollectionControl
    Friend WithEvents CPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents CToolTip As System.Windows.Forms.ToolTip

End Class
