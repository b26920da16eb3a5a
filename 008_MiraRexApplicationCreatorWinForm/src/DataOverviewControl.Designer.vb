<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataOverviewControl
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
    Me.components = New System.ComponentModel.Container()
    Dim ShortcutGenerator1 As MiraRex.WinForms.StandardForms.ShortcutGenerator = New MiraRex.WinForms.StandardForms.ShortcutGenerator()
    Me.CtlMainTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
    Me.CtlFieldEntry = New MiraRex.ApplicationCreator.WinForms.FieldEntry()
    Me.CtlQueryExecution = New MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl()
    Me.CtlCommandTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
    Me.CtlSplit = New System.Windows.Forms.Panel()
    Me.CtlToolTip = New System.Windows.Forms.ToolTip(Me.components)
    Me.CtlTimer = New System.Windows.Forms.Timer(Me.components)
    Me.CtlMainTableLayoutPanel.SuspendLayout()
    Me.SuspendLayout()
    '
    'CtlMainTableLayoutPanel
    '
    Me.CtlMainTableLayoutPanel.ColumnCount = 1
    Me.CtlMainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlFieldEntry, 0, 0)
    Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlQueryExecution, 0, 2)
    Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlCommandTableLayoutPanel, 0, 3)
    Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlSplit, 0, 1)
    Me.CtlMainTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CtlMainTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
    Me.CtlMainTableLayoutPanel.Margin = New System.Windows.Forms.Padding(2)
    Me.CtlMainTableLayoutPanel.Name = "CtlMainTableLayoutPanel"
    Me.CtlMainTableLayoutPanel.RowCount = 4
    Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.CtlMainTableLayoutPanel.Size = New System.Drawing.Size(586, 449)
    Me.CtlMainTableLayoutPanel.TabIndex = 0
    '
    'CtlFieldEntry
    '
    Me.CtlFieldEntry.AutoScroll = True
    Me.CtlFieldEntry.AutoSize = True
    Me.CtlFieldEntry.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.CtlFieldEntry.Description = ""
    Me.CtlFieldEntry.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CtlFieldEntry.ForcedMinLabelWidth = 0
    Me.CtlFieldEntry.Location = New System.Drawing.Point(8, 8)
    Me.CtlFieldEntry.Margin = New System.Windows.Forms.Padding(8)
    Me.CtlFieldEntry.Name = "CtlFieldEntry"
    Me.CtlFieldEntry.ShortcutGenerator = ShortcutGenerator1
    Me.CtlFieldEntry.Size = New System.Drawing.Size(570, 1)
    Me.CtlFieldEntry.TabIndex = 0
    '
    'CtlQueryExecution
    '
    Me.CtlQueryExecution.AllowCustomPrecedingOrderByExpression = False
    Me.CtlQueryExecution.ColumnAutoSizeStyle = MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl.AutoSizeStyle.UserDefined
    Me.CtlQueryExecution.DisplayMaxRowsSettings = True
    Me.CtlQueryExecution.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CtlQueryExecution.EnableBrowsing = False
    Me.CtlQueryExecution.EnableContextMenus = False
    Me.CtlQueryExecution.KeepUnformattedData = True
    Me.CtlQueryExecution.Location = New System.Drawing.Point(2, 22)
    Me.CtlQueryExecution.Margin = New System.Windows.Forms.Padding(2)
    Me.CtlQueryExecution.Name = "CtlQueryExecution"
    Me.CtlQueryExecution.QueryDefinition = Nothing
    Me.CtlQueryExecution.SelectFullRowDefaultContextMenuField = Nothing
    Me.CtlQueryExecution.SelectFullRowsOnly = True
    Me.CtlQueryExecution.Size = New System.Drawing.Size(582, 421)
    Me.CtlQueryExecution.TabIndex = 1
    '
    'CtlCommandTableLayoutPanel
    '
    Me.CtlCommandTableLayoutPanel.AutoSize = True
    Me.CtlCommandTableLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
    Me.CtlCommandTableLayoutPanel.ColumnCount = 1
    Me.CtlCommandTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
    Me.CtlCommandTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CtlCommandTableLayoutPanel.Location = New System.Drawing.Point(2, 447)
    Me.CtlCommandTableLayoutPanel.Margin = New System.Windows.Forms.Padding(2)
    Me.CtlCommandTableLayoutPanel.Name = "CtlCommandTableLayoutPanel"
    Me.CtlCommandTableLayoutPanel.RowCount = 1
    Me.CtlCommandTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
    Me.CtlCommandTableLayoutPanel.Size = New System.Drawing.Size(582, 1)
    Me.CtlCommandTableLayoutPanel.TabIndex = 2
    '
    'CtlSplit
    '
    Me.CtlSplit.BackColor = System.Drawing.SystemColors.Control
    Me.CtlSplit.Cursor = System.Windows.Forms.Cursors.HSplit
    Me.CtlSplit.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CtlSplit.Location = New System.Drawing.Point(0, 16)
    Me.CtlSplit.Margin = New System.Windows.Forms.Padding(0)
    Me.CtlSplit.Name = "CtlSplit"
    Me.CtlSplit.Size = New System.Drawing.Size(586, 4)
    Me.CtlSplit.TabIndex = 3
    Me.CtlToolTip.SetToolTip(Me.CtlSplit, "Ziehen oder Doppelklicken")
    '
    'CtlToolTip
    '
    Me.CtlToolTip.AutoPopDelay = 30000
    Me.CtlToolTip.InitialDelay = 500
    Me.CtlToolTip.ReshowDelay = 100
    '
    'CtlTimer
    '
    Me.CtlTimer.Interval = 500
    '
    'DataOverviewControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.CtlMainTableLayoutPanel)
    Me.Margin = New System.Windows.Forms.Padding(2)
    Me.Name = "DataOverviewControl"
    Me.Size = New System.Drawing.Size(586, 449)
    Me.CtlMainTableLayoutPanel.ResumeLayout(False)
    Me.CtlMainTableLayoutPanel.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents CtlMainTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents CtlFieldEntry As FieldEntry
  Friend WithEvents CtlQueryExecution As AdHocAnalysisQueryExecutionControl
  Friend WithEvents CtlCommandTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents CtlToolTip As System.Windows.Forms.ToolTip
  Friend WithEvents CtlTimer As System.Windows.Forms.Timer
  Friend WithEvents CtlSplit As System.Windows.Forms.Panel

End Class
