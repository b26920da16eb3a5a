<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdHocAnalysisQueryExecutionControl
	Inherits System.Windows.Forms.UserControl

	Private components As System.ComponentModel.IContainer

	Protected WithEvents CDataGridView As AdHocAnalysisDataGridView
	Protected WithEvents CRowCountLabel As System.Windows.Forms.Label
	Protected WithEvents CBrowse As System.Windows.Forms.Button
	Protected WithEvents CToolTip As System.Windows.Forms.ToolTip
	Protected WithEvents CCancelFormatting As System.Windows.Forms.Button
	Protected WithEvents CBackgroundWorker As System.ComponentModel.BackgroundWorker
	Friend WithEvents CTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
	Friend WithEvents CmdAutoSizeNow As System.Windows.Forms.Button
	Friend WithEvents CtlAutoSizeAlways As System.Windows.Forms.CheckBox
	Friend WithEvents CContextMenuStrip As System.Windows.Forms.ContextMenuStrip

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				CancelExecutingQuery()
				components.Dispose()
			End If

		Finally
			MyBase.Dispose(disposing)

		End Try
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim DataGridViewCellStyle As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Me.CRowCountLabel = New System.Windows.Forms.Label
		Me.CBrowse = New System.Windows.Forms.Button
		Me.CToolTip = New System.Windows.Forms.ToolTip(Me.components)
		Me.CCancelFormatting = New System.Windows.Forms.Button
		Me.CmdAutoSizeNow = New System.Windows.Forms.Button
		Me.CtlAutoSizeAlways = New System.Windows.Forms.CheckBox
		Me.CBackgroundWorker = New System.ComponentModel.BackgroundWorker
		Me.CTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel
		Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel
		Me.CContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
		Me.CDataGridView = New MiraRex.ApplicationCreator.WinForms.AdHocAnalysisDataGridView
		Me.CTableLayoutPanel.SuspendLayout()
		Me.FlowLayoutPanel1.SuspendLayout()
		CType(Me.CDataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'CRowCountLabel
		'
		Me.CRowCountLabel.BackColor = System.Drawing.SystemColors.Control
		Me.CRowCountLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CRowCountLabel.Location = New System.Drawing.Point(2, 184)
		Me.CRowCountLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.CRowCountLabel.Name = "CRowCountLabel"
		Me.CRowCountLabel.Size = New System.Drawing.Size(428, 24)
		Me.CRowCountLabel.TabIndex = 2
		Me.CRowCountLabel.Text = "Die Abfrage wurde noch nicht ausgeführt."
		Me.CRowCountLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'CBrowse
		'
		Me.CBrowse.Anchor = System.Windows.Forms.AnchorStyles.Top
		Me.CBrowse.Enabled = False
		Me.CBrowse.Location = New System.Drawing.Point(2, 2)
		Me.CBrowse.Margin = New System.Windows.Forms.Padding(2)
		Me.CBrowse.Name = "CBrowse"
		Me.CBrowse.Size = New System.Drawing.Size(18, 20)
		Me.CBrowse.TabIndex = 1
		Me.CBrowse.Text = "&..."
		Me.CBrowse.UseVisualStyleBackColor = True
		'
		'CToolTip
		'
		Me.CToolTip.AutoPopDelay = 30000
		'
		'CCancelFormatting
		'
		Me.CCancelFormatting.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CCancelFormatting.Font = New System.Drawing.Font("Wingdings", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CCancelFormatting.Location = New System.Drawing.Point(434, 186)
		Me.CCancelFormatting.Margin = New System.Windows.Forms.Padding(2)
		Me.CCancelFormatting.Name = "CCancelFormatting"
		Me.CCancelFormatting.Size = New System.Drawing.Size(18, 20)
		Me.CCancelFormatting.TabIndex = 3
		Me.CCancelFormatting.Text = ChrW(&HF0FB)
		Me.CToolTip.SetToolTip(Me.CCancelFormatting, "Formatierung abbrechen")
		Me.CCancelFormatting.UseVisualStyleBackColor = True
		Me.CCancelFormatting.Visible = False
		'
		'CmdAutoSizeNow
		'
		Me.CmdAutoSizeNow.Font = New System.Drawing.Font("Wingdings 3", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CmdAutoSizeNow.Location = New System.Drawing.Point(2, 50)
		Me.CmdAutoSizeNow.Margin = New System.Windows.Forms.Padding(2)
		Me.CmdAutoSizeNow.Name = "CmdAutoSizeNow"
		Me.CmdAutoSizeNow.Size = New System.Drawing.Size(18, 20)
		Me.CmdAutoSizeNow.TabIndex = 3
		Me.CmdAutoSizeNow.Text = "n"
		Me.CToolTip.SetToolTip(Me.CmdAutoSizeNow, "Automatische Spaltenbreite jetzt")
		Me.CmdAutoSizeNow.UseVisualStyleBackColor = True
		'
		'CtlAutoSizeAlways
		'
		Me.CtlAutoSizeAlways.Appearance = System.Windows.Forms.Appearance.Button
		Me.CtlAutoSizeAlways.Font = New System.Drawing.Font("Wingdings", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CtlAutoSizeAlways.Location = New System.Drawing.Point(2, 26)
		Me.CtlAutoSizeAlways.Margin = New System.Windows.Forms.Padding(2)
		Me.CtlAutoSizeAlways.Name = "CtlAutoSizeAlways"
		Me.CtlAutoSizeAlways.Size = New System.Drawing.Size(18, 20)
		Me.CtlAutoSizeAlways.TabIndex = 4
		Me.CtlAutoSizeAlways.Text = "ó"
		Me.CToolTip.SetToolTip(Me.CtlAutoSizeAlways, "Automatische Spaltenbreite immer")
		Me.CtlAutoSizeAlways.UseVisualStyleBackColor = True
		'
		'CBackgroundWorker
		'
		Me.CBackgroundWorker.WorkerReportsProgress = True
		Me.CBackgroundWorker.WorkerSupportsCancellation = True
		'
		'CTableLayoutPanel
		'
		Me.CTableLayoutPanel.ColumnCount = 3
		Me.CTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.CTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
		Me.CTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
		Me.CTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 15.0!))
		Me.CTableLayoutPanel.Controls.Add(Me.CCancelFormatting, 1, 1)
		Me.CTableLayoutPanel.Controls.Add(Me.CDataGridView, 0, 0)
		Me.CTableLayoutPanel.Controls.Add(Me.CRowCountLabel, 0, 1)
		Me.CTableLayoutPanel.Controls.Add(Me.FlowLayoutPanel1, 2, 0)
		Me.CTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
		Me.CTableLayoutPanel.Margin = New System.Windows.Forms.Padding(2)
		Me.CTableLayoutPanel.Name = "CTableLayoutPanel"
		Me.CTableLayoutPanel.RowCount = 2
		Me.CTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.CTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
		Me.CTableLayoutPanel.Size = New System.Drawing.Size(480, 208)
		Me.CTableLayoutPanel.TabIndex = 4
		'
		'FlowLayoutPanel1
		'
		Me.FlowLayoutPanel1.AutoSize = True
		Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.FlowLayoutPanel1.Controls.Add(Me.CBrowse)
		Me.FlowLayoutPanel1.Controls.Add(Me.CtlAutoSizeAlways)
		Me.FlowLayoutPanel1.Controls.Add(Me.CmdAutoSizeNow)
		Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
		Me.FlowLayoutPanel1.Location = New System.Drawing.Point(456, 2)
		Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(2)
		Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
		Me.FlowLayoutPanel1.Size = New System.Drawing.Size(22, 72)
		Me.FlowLayoutPanel1.TabIndex = 4
		'
		'CContextMenuStrip
		'
		Me.CContextMenuStrip.Name = "CContextMenuStrip"
		Me.CContextMenuStrip.Size = New System.Drawing.Size(181, 26)
		'
		'CDataGridView
		'
		Me.CDataGridView.AllowUserToAddRows = False
		Me.CDataGridView.AllowUserToDeleteRows = False
		Me.CDataGridView.AllowUserToOrderColumns = True
		Me.CDataGridView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.CDataGridView.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
		Me.CDataGridView.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.CDataGridView.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableAlwaysIncludeHeaderText
		Me.CDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.CTableLayoutPanel.SetColumnSpan(Me.CDataGridView, 2)
		DataGridViewCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopLeft
		DataGridViewCellStyle.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		DataGridViewCellStyle.Padding = New System.Windows.Forms.Padding(0)
		Me.CDataGridView.DefaultCellStyle = DataGridViewCellStyle
		Me.CDataGridView.Location = New System.Drawing.Point(2, 2)
		Me.CDataGridView.Margin = New System.Windows.Forms.Padding(2)
		Me.CDataGridView.Name = "CDataGridView"
		Me.CDataGridView.ReadOnly = True
		Me.CDataGridView.Size = New System.Drawing.Size(450, 180)
		Me.CDataGridView.StandardTab = True
		Me.CDataGridView.TabIndex = 0
		'
		'AdHocAnalysisQueryExecutionControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.CTableLayoutPanel)
		Me.Margin = New System.Windows.Forms.Padding(2)
		Me.Name = "AdHocAnalysisQueryExecutionControl"
		Me.Size = New System.Drawing.Size(480, 208)
		Me.CTableLayoutPanel.ResumeLayout(False)
		Me.CTableLayoutPanel.PerformLayout()
		Me.FlowLayoutPanel1.ResumeLayout(False)
		CType(Me.CDataGridView, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

End Class
