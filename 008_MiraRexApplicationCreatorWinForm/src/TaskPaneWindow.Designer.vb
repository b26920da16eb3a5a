<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskPaneWindow
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TaskPaneWindow))
        Me.CAutoShowTaskPaneOnStartup = New System.Windows.Forms.CheckBox
        Me.CTaskPaneItemBaseCollectionControl = New MiraRex.ApplicationCreator.WinForms.TaskPaneItemBaseCollectionControl
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.Label1 = New System.Windows.Forms.Label
        Me.CHideAll = New System.Windows.Forms.LinkLabel
        Me.CShowAll = New System.Windows.Forms.LinkLabel
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CAutoShowTaskPaneOnStartup
        '
        Me.CAutoShowTaskPaneOnStartup.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CAutoShowTaskPaneOnStartup.AutoSize = True
        Me.CAutoShowTaskPaneOnStartup.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CAutoShowTaskPaneOnStartup.Location = New System.Drawing.Point(12, 342)
        Me.CAutoShowTaskPaneOnStartup.Name = "CAutoShowTaskPaneOnStartup"
        Me.CAutoShowTaskPaneOnStartup.Padding = New System.Windows.Forms.Padding(5)
        Me.CAutoShowTaskPaneOnStartup.Size = New System.Drawing.Size(359, 31)
        Me.CAutoShowTaskPaneOnStartup.TabIndex = 1
        Me.CAutoShowTaskPaneOnStartup.Text = "Dieses Fenster bei jedem Programmstart anzeigen"
        Me.CAutoShowTaskPaneOnStartup.UseVisualStyleBackColor = True
        '
        'CTaskPaneItemBaseCollectionControl
        '
        Me.CTaskPaneItemBaseCollectionControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CTaskPaneItemBaseCollectionControl.ApplicationCompleter = Nothing
        Me.CTaskPaneItemBaseCollectionControl.AutoScroll = True
        Me.CTaskPaneItemBaseCollectionControl.Location = New System.Drawing.Point(12, 12)
        Me.CTaskPaneItemBaseCollectionControl.Name = "CTaskPaneItemBaseCollectionControl"
        Me.CTaskPaneItemBaseCollectionControl.Size = New System.Drawing.Size(744, 330)
        Me.CTaskPaneItemBaseCollectionControl.TabIndex = 0
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Controls.Add(Me.Label1)
        Me.FlowLayoutPanel1.Controls.Add(Me.CShowAll)
        Me.FlowLayoutPanel1.Controls.Add(Me.CHideAll)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(548, 348)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(208, 17)
        Me.FlowLayoutPanel1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(30, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "alle"
        '
        'CHideAll
        '
        Me.CHideAll.AutoSize = True
        Me.CHideAll.Location = New System.Drawing.Point(123, 0)
        Me.CHideAll.Name = "CHideAll"
        Me.CHideAll.Size = New System.Drawing.Size(82, 17)
        Me.CHideAll.TabIndex = 1
        Me.CHideAll.TabStop = True
        Me.CHideAll.Text = "ausblenden"
        '
        'CShowAll
        '
        Me.CShowAll.AutoSize = True
        Me.CShowAll.Location = New System.Drawing.Point(39, 0)
        Me.CShowAll.Name = "CShowAll"
        Me.CShowAll.Size = New System.Drawing.Size(78, 17)
        Me.CShowAll.TabIndex = 2
        Me.CShowAll.TabStop = True
        Me.CShowAll.Text = "einblenden"
        '
        'TaskPaneWindow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(768, 377)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.CTaskPaneItemBaseCollectionControl)
        Me.Controls.Add(Me.CAutoShowTaskPaneOnStartup)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "TaskPaneWindow"
        Me.ShowInTaskbar = False
        Me.Text = "Aufgaben"
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CTaskPaneItemBaseCollectionControl As MiraRex.ApplicationCreator.WinForms.TaskPaneItemBaseCollectionControl
    Friend WithEvents CAutoShowTaskPaneOnStartup As System.Windows.Forms.CheckBox
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CHideAll As System.Windows.Forms.LinkLabel
    Friend WithEvents CShowAll As System.Windows.Forms.LinkLabel
End Class
