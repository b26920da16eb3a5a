<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddRemoveLargeReferenceValuesWizardStepControl
    Inherits WizardStepControlWithShortcutGeneratorBase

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
        Me.components = New System.ComponentModel.Container
        Me.CtlList = New System.Windows.Forms.ListBox
        Me.CtlListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.CtlAdd = New System.Windows.Forms.Button
        Me.CtlRemove = New System.Windows.Forms.Button
        Me.CtlTableActions = New MiraRex.WinForms.Controls.ButtonMenu
        Me.CtlCount = New System.Windows.Forms.Label
        Me.CClearFilter = New System.Windows.Forms.Button
        Me.CFilterLabel = New MiraRex.WinForms.Controls.FullSelectLabel
        Me.CFilterText = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
        Me.CMainTablePanel = New System.Windows.Forms.TableLayoutPanel
        Me.CButtonTablePanel = New System.Windows.Forms.TableLayoutPanel
        Me.CFilterTablePanel = New System.Windows.Forms.TableLayoutPanel
        Me.CTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.CtlListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMainTablePanel.SuspendLayout()
        Me.CButtonTablePanel.SuspendLayout()
        Me.CFilterTablePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtlList
        '
        Me.CtlList.DataSource = Me.CtlListBindingSource
        Me.CtlList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlList.FormattingEnabled = True
        Me.CtlList.IntegralHeight = False
        Me.CtlList.Location = New System.Drawing.Point(2, 63)
        Me.CtlList.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlList.Name = "CtlList"
        Me.CtlList.Size = New System.Drawing.Size(476, 295)
        Me.CtlList.TabIndex = 0
        '
        'CtlAdd
        '
        Me.CtlAdd.Location = New System.Drawing.Point(2, 2)
        Me.CtlAdd.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlAdd.Name = "CtlAdd"
        Me.CtlAdd.Size = New System.Drawing.Size(90, 26)
        Me.CtlAdd.TabIndex = 0
        Me.CtlAdd.Text = "Hinzufügen..."
        Me.CtlAdd.UseVisualStyleBackColor = True
        '
        'CtlRemove
        '
        Me.CtlRemove.Enabled = False
        Me.CtlRemove.Location = New System.Drawing.Point(96, 2)
        Me.CtlRemove.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlRemove.Name = "CtlRemove"
        Me.CtlRemove.Size = New System.Drawing.Size(90, 26)
        Me.CtlRemove.TabIndex = 1
        Me.CtlRemove.Text = "Entfernen"
        Me.CtlRemove.UseVisualStyleBackColor = True
        '
        'CtlTableActions
        '
        Me.CtlTableActions.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlTableActions.Enabled = False
        Me.CtlTableActions.Location = New System.Drawing.Point(387, 3)
        Me.CtlTableActions.Name = "CtlTableActions"
        Me.CtlTableActions.Size = New System.Drawing.Size(90, 26)
        Me.CtlTableActions.TabIndex = 2
        Me.CtlTableActions.Text = "↓ Extras"
        Me.CtlTableActions.UseVisualStyleBackColor = True
        Me.CtlTableActions.Visible = False
        '
        'CtlCount
        '
        Me.CtlCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlCount.Location = New System.Drawing.Point(191, 3)
        Me.CtlCount.Name = "CtlCount"
        Me.CtlCount.Size = New System.Drawing.Size(190, 26)
        Me.CtlCount.TabIndex = 5
        Me.CtlCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CClearFilter
        '
        Me.CClearFilter.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CClearFilter.AutoSize = True
        Me.CClearFilter.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CClearFilter.Location = New System.Drawing.Point(452, 3)
        Me.CClearFilter.Name = "CClearFilter"
        Me.CClearFilter.Size = New System.Drawing.Size(25, 23)
        Me.CClearFilter.TabIndex = 2
        Me.CClearFilter.Text = "Ø"
        Me.CClearFilter.UseVisualStyleBackColor = True
        '
        'CFilterLabel
        '
        Me.CFilterLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.CFilterLabel.AutoSize = True
        Me.CFilterLabel.FilledWithPoints = False
        Me.CFilterLabel.FixedTargetControl = Me.CFilterText
        Me.CFilterLabel.Location = New System.Drawing.Point(3, 8)
        Me.CFilterLabel.Name = "CFilterLabel"
        Me.CFilterLabel.Size = New System.Drawing.Size(32, 13)
        Me.CFilterLabel.TabIndex = 0
        Me.CFilterLabel.Text = "Filter:"
        '
        'CFilterText
        '
        Me.CFilterText.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CFilterText.Location = New System.Drawing.Point(41, 4)
        Me.CFilterText.Name = "CFilterText"
        Me.CFilterText.Size = New System.Drawing.Size(405, 20)
        Me.CFilterText.TabIndex = 1
        '
        'CMainTablePanel
        '
        Me.CMainTablePanel.ColumnCount = 1
        Me.CMainTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CMainTablePanel.Controls.Add(Me.CtlList, 0, 2)
        Me.CMainTablePanel.Controls.Add(Me.CButtonTablePanel, 0, 0)
        Me.CMainTablePanel.Controls.Add(Me.CFilterTablePanel, 0, 1)
        Me.CMainTablePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CMainTablePanel.Location = New System.Drawing.Point(0, 0)
        Me.CMainTablePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CMainTablePanel.Name = "CMainTablePanel"
        Me.CMainTablePanel.RowCount = 3
        Me.CMainTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CMainTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CMainTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CMainTablePanel.Size = New System.Drawing.Size(480, 360)
        Me.CMainTablePanel.TabIndex = 7
        '
        'CButtonTablePanel
        '
        Me.CButtonTablePanel.AutoSize = True
        Me.CButtonTablePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CButtonTablePanel.ColumnCount = 4
        Me.CButtonTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CButtonTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CButtonTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CButtonTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CButtonTablePanel.Controls.Add(Me.CtlAdd, 0, 0)
        Me.CButtonTablePanel.Controls.Add(Me.CtlTableActions, 3, 0)
        Me.CButtonTablePanel.Controls.Add(Me.CtlRemove, 1, 0)
        Me.CButtonTablePanel.Controls.Add(Me.CtlCount, 2, 0)
        Me.CButtonTablePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CButtonTablePanel.Location = New System.Drawing.Point(0, 0)
        Me.CButtonTablePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CButtonTablePanel.Name = "CButtonTablePanel"
        Me.CButtonTablePanel.RowCount = 1
        Me.CButtonTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CButtonTablePanel.Size = New System.Drawing.Size(480, 32)
        Me.CButtonTablePanel.TabIndex = 0
        '
        'CFilterTablePanel
        '
        Me.CFilterTablePanel.AutoSize = True
        Me.CFilterTablePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CFilterTablePanel.ColumnCount = 3
        Me.CFilterTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CFilterTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CFilterTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CFilterTablePanel.Controls.Add(Me.CFilterText, 1, 0)
        Me.CFilterTablePanel.Controls.Add(Me.CClearFilter, 2, 0)
        Me.CFilterTablePanel.Controls.Add(Me.CFilterLabel, 0, 0)
        Me.CFilterTablePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CFilterTablePanel.Location = New System.Drawing.Point(0, 32)
        Me.CFilterTablePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CFilterTablePanel.Name = "CFilterTablePanel"
        Me.CFilterTablePanel.RowCount = 1
        Me.CFilterTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CFilterTablePanel.Size = New System.Drawing.Size(480, 29)
        Me.CFilterTablePanel.TabIndex = 1
        '
        'CTimer
        '
        Me.CTimer.Interval = 500
        '
        'AddRemoveLargeReferenceValuesWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CMainTablePanel)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "AddRemoveLargeReferenceValuesWizardStepControl"
        Me.Size = New System.Drawing.Size(480, 360)
        CType(Me.CtlListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMainTablePanel.ResumeLayout(False)
        Me.CMainTablePanel.PerformLayout()
        Me.CButtonTablePanel.ResumeLayout(False)
        Me.CFilterTablePanel.ResumeLayout(False)
        Me.CFilterTablePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CtlList As System.Windows.Forms.ListBox
    Friend WithEvents CtlAdd As System.Windows.Forms.Button
    Friend WithEvents CtlRemove As System.Windows.Forms.Button
    Friend WithEvents CtlListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CtlTableActions As MiraRex.WinForms.Controls.ButtonMenu
    Friend WithEvents CtlCount As System.Windows.Forms.Label
    Friend WithEvents CClearFilter As System.Windows.Forms.Button
    Friend WithEvents CFilterLabel As MiraRex.WinForms.Controls.FullSelectLabel
    Friend WithEvents CFilterText As MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
    Friend WithEvents CMainTablePanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CButtonTablePanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CFilterTablePanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CTimer As System.Windows.Forms.Timer
End Class
