<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckableTabularDataCollectionWizardStepControl
    Inherits MiraRex.ApplicationCreator.WinForms.WizardStepControlWithShortcutGeneratorBase

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                myEnableRowStateChangedHandler = False
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CheckableTabularDataCollectionWizardStepControl))
        Dim ShortcutGenerator5 As MiraRex.WinForms.StandardForms.ShortcutGenerator = New MiraRex.WinForms.StandardForms.ShortcutGenerator
        Me.CDescription = New System.Windows.Forms.Label
        Me.CGrid = New System.Windows.Forms.DataGridView
        Me.Checked = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.CBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.CTablePanel = New System.Windows.Forms.TableLayoutPanel
        Me.CCheckedCount = New System.Windows.Forms.Label
        Me.CtlButtonFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel
        Me.CCheckAll = New System.Windows.Forms.Button
        Me.CCheckNone = New System.Windows.Forms.Button
        Me.CFilterLabel = New MiraRex.WinForms.Controls.FullSelectLabel
        Me.CClearFilter = New System.Windows.Forms.Button
        Me.CFilterOnlyActive = New System.Windows.Forms.CheckBox
        Me.CTimer = New System.Windows.Forms.Timer(Me.components)
        Me.CFilterText = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
        Me.CAdditionalDataFieldEntry = New FieldEntry
        CType(Me.CGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CTablePanel.SuspendLayout()
        Me.CtlButtonFlowLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CDescription
        '
        Me.CDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CDescription.AutoSize = True
        Me.CTablePanel.SetColumnSpan(Me.CDescription, 4)
        Me.CDescription.Location = New System.Drawing.Point(2, 0)
        Me.CDescription.Margin = New System.Windows.Forms.Padding(2, 0, 2, 10)
        Me.CDescription.Name = "CDescription"
        Me.CDescription.Size = New System.Drawing.Size(309, 13)
        Me.CDescription.TabIndex = 0
        Me.CDescription.Text = "Description"
        Me.CDescription.UseMnemonic = False
        '
        'CGrid
        '
        Me.CGrid.AllowUserToAddRows = False
        Me.CGrid.AllowUserToDeleteRows = False
        Me.CGrid.AllowUserToResizeColumns = False
        Me.CGrid.AllowUserToResizeRows = False
        Me.CGrid.AutoGenerateColumns = False
        Me.CGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.CGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.CGrid.BackgroundColor = System.Drawing.SystemColors.Control
        Me.CGrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CGrid.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.SingleHorizontal
        Me.CGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.CGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Checked})
        Me.CTablePanel.SetColumnSpan(Me.CGrid, 4)
        Me.CGrid.DataSource = Me.CBindingSource
        Me.CGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CGrid.GridColor = System.Drawing.SystemColors.Control
        Me.CGrid.Location = New System.Drawing.Point(2, 60)
        Me.CGrid.Margin = New System.Windows.Forms.Padding(2)
        Me.CGrid.Name = "CGrid"
        Me.CGrid.RowHeadersVisible = False
        Me.CGrid.RowTemplate.Height = 24
        Me.CGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.CGrid.ShowEditingIcon = False
        Me.CGrid.ShowRowErrors = False
        Me.CGrid.Size = New System.Drawing.Size(309, 186)
        Me.CGrid.TabIndex = 4
        '
        'Checked
        '
        Me.Checked.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Checked.DataPropertyName = "Checked"
        Me.Checked.Frozen = True
        Me.Checked.HeaderText = ""
        Me.Checked.Name = "Checked"
        Me.Checked.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Checked.Width = 5
        '
        'CBindingSource
        '
        Me.CBindingSource.AllowNew = False
        '
        'CTablePanel
        '
        Me.CTablePanel.ColumnCount = 4
        Me.CTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CTablePanel.Controls.Add(Me.CCheckedCount, 0, 4)
        Me.CTablePanel.Controls.Add(Me.CDescription, 0, 0)
        Me.CTablePanel.Controls.Add(Me.CGrid, 0, 3)
        Me.CTablePanel.Controls.Add(Me.CtlButtonFlowLayoutPanel, 0, 5)
        Me.CTablePanel.Controls.Add(Me.CFilterLabel, 0, 2)
        Me.CTablePanel.Controls.Add(Me.CFilterText, 1, 2)
        Me.CTablePanel.Controls.Add(Me.CClearFilter, 2, 2)
        Me.CTablePanel.Controls.Add(Me.CFilterOnlyActive, 3, 2)
        Me.CTablePanel.Controls.Add(Me.CAdditionalDataFieldEntry, 0, 1)
        Me.CTablePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CTablePanel.Location = New System.Drawing.Point(0, 0)
        Me.CTablePanel.Margin = New System.Windows.Forms.Padding(2)
        Me.CTablePanel.Name = "CTablePanel"
        Me.CTablePanel.RowCount = 6
        Me.CTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTablePanel.Size = New System.Drawing.Size(313, 297)
        Me.CTablePanel.TabIndex = 0
        '
        'CCheckedCount
        '
        Me.CCheckedCount.AutoSize = True
        Me.CTablePanel.SetColumnSpan(Me.CCheckedCount, 4)
        Me.CCheckedCount.Location = New System.Drawing.Point(3, 248)
        Me.CCheckedCount.Name = "CCheckedCount"
        Me.CCheckedCount.Size = New System.Drawing.Size(85, 13)
        Me.CCheckedCount.TabIndex = 2
        Me.CCheckedCount.Text = "CCheckedCount"
        '
        'CtlButtonFlowLayoutPanel
        '
        Me.CtlButtonFlowLayoutPanel.AutoSize = True
        Me.CTablePanel.SetColumnSpan(Me.CtlButtonFlowLayoutPanel, 4)
        Me.CtlButtonFlowLayoutPanel.Controls.Add(Me.CCheckAll)
        Me.CtlButtonFlowLayoutPanel.Controls.Add(Me.CCheckNone)
        Me.CtlButtonFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlButtonFlowLayoutPanel.Location = New System.Drawing.Point(3, 264)
        Me.CtlButtonFlowLayoutPanel.Name = "CtlButtonFlowLayoutPanel"
        Me.CtlButtonFlowLayoutPanel.Size = New System.Drawing.Size(307, 30)
        Me.CtlButtonFlowLayoutPanel.TabIndex = 5
        '
        'CCheckAll
        '
        Me.CCheckAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CCheckAll.Location = New System.Drawing.Point(2, 2)
        Me.CCheckAll.Margin = New System.Windows.Forms.Padding(2)
        Me.CCheckAll.Name = "CCheckAll"
        Me.CCheckAll.Size = New System.Drawing.Size(99, 26)
        Me.CCheckAll.TabIndex = 0
        Me.CCheckAll.Text = "Alle markieren"
        Me.CCheckAll.UseVisualStyleBackColor = True
        '
        'CCheckNone
        '
        Me.CCheckNone.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CCheckNone.Location = New System.Drawing.Point(105, 2)
        Me.CCheckNone.Margin = New System.Windows.Forms.Padding(2)
        Me.CCheckNone.Name = "CCheckNone"
        Me.CCheckNone.Size = New System.Drawing.Size(99, 26)
        Me.CCheckNone.TabIndex = 1
        Me.CCheckNone.Text = "Nichts markieren"
        Me.CCheckNone.UseVisualStyleBackColor = True
        '
        'CFilterLabel
        '
        Me.CFilterLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.CFilterLabel.AutoSize = True
        Me.CFilterLabel.FilledWithPoints = True
        Me.CFilterLabel.FixedTargetControl = Nothing
        Me.CFilterLabel.Location = New System.Drawing.Point(3, 37)
        Me.CFilterLabel.Name = "CFilterLabel"
        Me.CFilterLabel.Size = New System.Drawing.Size(29, 13)
        Me.CFilterLabel.TabIndex = 1
        Me.CFilterLabel.Text = "Filter"
        '
        'CClearFilter
        '
        Me.CClearFilter.AutoSize = True
        Me.CClearFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CClearFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CClearFilter.Location = New System.Drawing.Point(194, 32)
        Me.CClearFilter.Name = "CClearFilter"
        Me.CClearFilter.Size = New System.Drawing.Size(23, 23)
        Me.CClearFilter.TabIndex = 3
        Me.CClearFilter.TabStop = False
        Me.CClearFilter.Text = "ø"
        Me.CClearFilter.UseVisualStyleBackColor = True
        '
        'CFilterOnlyActive
        '
        Me.CFilterOnlyActive.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.CFilterOnlyActive.AutoSize = True
        Me.CFilterOnlyActive.Location = New System.Drawing.Point(223, 35)
        Me.CFilterOnlyActive.Name = "CFilterOnlyActive"
        Me.CFilterOnlyActive.Size = New System.Drawing.Size(87, 17)
        Me.CFilterOnlyActive.TabIndex = 6
        Me.CFilterOnlyActive.Text = "nur gewählte"
        Me.CFilterOnlyActive.UseVisualStyleBackColor = True
        '
        'CTimer
        '
        Me.CTimer.Interval = 500
        '
        'CFilterText
        '
        Me.CFilterText.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CFilterText.DatabaseValue = resources.GetObject("CFilterText.DatabaseValue")
        Me.CFilterText.Field = Nothing
        Me.CFilterText.Location = New System.Drawing.Point(35, 33)
        Me.CFilterText.Margin = New System.Windows.Forms.Padding(0, 3, 0, 3)
        Me.CFilterText.Name = "CFilterText"
        Me.CFilterText.NoEdit = False
        Me.CFilterText.Size = New System.Drawing.Size(156, 20)
        Me.CFilterText.TabIndex = 2
        Me.CFilterText.TooltipText = "Geben Sie einen oder mehrere Suchbegriffe an. * und ? können als Platzhalter ver" & _
            "wendet werden."
        '
        'CAdditionalDataFieldEntry
        '
        Me.CAdditionalDataFieldEntry.AutoScroll = True
        Me.CAdditionalDataFieldEntry.AutoSize = True
        Me.CAdditionalDataFieldEntry.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CTablePanel.SetColumnSpan(Me.CAdditionalDataFieldEntry, 4)
        Me.CAdditionalDataFieldEntry.Description = ""
        Me.CAdditionalDataFieldEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CAdditionalDataFieldEntry.ForcedMinLabelWidth = 0
        Me.CAdditionalDataFieldEntry.Location = New System.Drawing.Point(3, 26)
        Me.CAdditionalDataFieldEntry.Name = "CAdditionalDataFieldEntry"
        Me.CAdditionalDataFieldEntry.ShortcutGenerator = ShortcutGenerator5
        Me.CAdditionalDataFieldEntry.Size = New System.Drawing.Size(307, 1)
        Me.CAdditionalDataFieldEntry.TabIndex = 7
        '
        'CheckableTabularDataCollectionWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CTablePanel)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "CheckableTabularDataCollectionWizardStepControl"
        Me.Size = New System.Drawing.Size(313, 297)
        CType(Me.CGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CTablePanel.ResumeLayout(False)
        Me.CTablePanel.PerformLayout()
        Me.CtlButtonFlowLayoutPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CDescription As System.Windows.Forms.Label
    Friend WithEvents CGrid As System.Windows.Forms.DataGridView
    Friend WithEvents CTablePanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ValueDataGridViewCheckBoxColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents Checked As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents CCheckAll As System.Windows.Forms.Button
    Friend WithEvents CCheckNone As System.Windows.Forms.Button
    Friend WithEvents CtlButtonFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents CFilterLabel As MiraRex.WinForms.Controls.FullSelectLabel
    Friend WithEvents CFilterText As MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
    Friend WithEvents CClearFilter As System.Windows.Forms.Button
    Friend WithEvents CFilterOnlyActive As System.Windows.Forms.CheckBox
    Friend WithEvents CBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CTimer As System.Windows.Forms.Timer
    Friend WithEvents CCheckedCount As System.Windows.Forms.Label
    Friend WithEvents CAdditionalDataFieldEntry As FieldEntry

End Class
