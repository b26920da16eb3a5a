Partial Public Class DataMigrationDialog
  Inherits MiraRex.WinForms.StandardForms.VisualStyleForm

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  Protected WithEvents cButtonOk As System.Windows.Forms.Button
  Protected WithEvents cLabelDestinationTableNameLabel As System.Windows.Forms.Label
  Protected WithEvents cLabelRowCountLabel As System.Windows.Forms.Label
  Protected WithEvents cLabelDestinationTableName As System.Windows.Forms.Label
  Protected WithEvents cLabelRowCount As System.Windows.Forms.Label
  Protected WithEvents cButtonCancel As System.Windows.Forms.Button
  Protected WithEvents cTabControl As System.Windows.Forms.TabControl
  Protected WithEvents cTabSettings As System.Windows.Forms.TabPage
  Friend WithEvents cTabLog As System.Windows.Forms.TabPage
  Protected WithEvents cLogger As MiraRex.WinForms.Controls.HierarchicalLogger
  Protected WithEvents cImageList As ImageList

  '<Hinweis> Die folgende Prozedur wird vom Windows Form-Designer benötigt.
  '<Hinweis> Das Bearbeiten der Prozedur ist mit dem Windows Form-Designer möglich.  
  '          Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataMigrationDialog))
    Me.cButtonOk = New System.Windows.Forms.Button()
    Me.cLabelDestinationTableNameLabel = New System.Windows.Forms.Label()
    Me.cLabelRowCountLabel = New System.Windows.Forms.Label()
    Me.cLabelDestinationTableName = New System.Windows.Forms.Label()
    Me.cLabelRowCount = New System.Windows.Forms.Label()
    Me.cButtonCancel = New System.Windows.Forms.Button()
    Me.cTabControl = New System.Windows.Forms.TabControl()
    Me.cTabSettings = New System.Windows.Forms.TabPage()
    Me.cTabLog = New System.Windows.Forms.TabPage()
    Me.cLogger = New MiraRex.WinForms.Controls.HierarchicalLogger()
    Me.cImageList = New System.Windows.Forms.ImageList(Me.components)
    Me.cTabControl.SuspendLayout()
    Me.cTabLog.SuspendLayout()
    Me.SuspendLayout()
    '
    'cButtonOk
    '
    Me.cButtonOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cButtonOk.Location = New System.Drawing.Point(528, 16)
    Me.cButtonOk.Name = "cButtonOk"
    Me.cButtonOk.Size = New System.Drawing.Size(88, 32)
    Me.cButtonOk.TabIndex = 0
    Me.cButtonOk.Text = "OK"
    '
    'cLabelDestinationTableNameLabel
    '
    Me.cLabelDestinationTableNameLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.cLabelDestinationTableNameLabel.Location = New System.Drawing.Point(16, 240)
    Me.cLabelDestinationTableNameLabel.Name = "cLabelDestinationTableNameLabel"
    Me.cLabelDestinationTableNameLabel.Size = New System.Drawing.Size(100, 23)
    Me.cLabelDestinationTableNameLabel.TabIndex = 2
    Me.cLabelDestinationTableNameLabel.Text = "Zieltabelle:"
    '
    'cLabelRowCountLabel
    '
    Me.cLabelRowCountLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.cLabelRowCountLabel.Location = New System.Drawing.Point(16, 280)
    Me.cLabelRowCountLabel.Name = "cLabelRowCountLabel"
    Me.cLabelRowCountLabel.Size = New System.Drawing.Size(100, 23)
    Me.cLabelRowCountLabel.TabIndex = 3
    Me.cLabelRowCountLabel.Text = "Datensätze:"
    '
    'cLabelDestinationTableName
    '
    Me.cLabelDestinationTableName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
              Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cLabelDestinationTableName.Location = New System.Drawing.Point(136, 240)
    Me.cLabelDestinationTableName.Name = "cLabelDestinationTableName"
    Me.cLabelDestinationTableName.Size = New System.Drawing.Size(480, 23)
    Me.cLabelDestinationTableName.TabIndex = 4
    '
    'cLabelRowCount
    '
    Me.cLabelRowCount.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
              Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cLabelRowCount.Location = New System.Drawing.Point(136, 280)
    Me.cLabelRowCount.Name = "cLabelRowCount"
    Me.cLabelRowCount.Size = New System.Drawing.Size(480, 23)
    Me.cLabelRowCount.TabIndex = 5
    '
    'cButtonCancel
    '
    Me.cButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.cButtonCancel.Location = New System.Drawing.Point(528, 56)
    Me.cButtonCancel.Name = "cButtonCancel"
    Me.cButtonCancel.Size = New System.Drawing.Size(88, 32)
    Me.cButtonCancel.TabIndex = 6
    Me.cButtonCancel.Text = "Abbrechen"
    '
    'cTabControl
    '
    Me.cTabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
              Or System.Windows.Forms.AnchorStyles.Left) _
              Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cTabControl.Controls.Add(Me.cTabSettings)
    Me.cTabControl.Controls.Add(Me.cTabLog)
    Me.cTabControl.Location = New System.Drawing.Point(16, 16)
    Me.cTabControl.Name = "cTabControl"
    Me.cTabControl.SelectedIndex = 0
    Me.cTabControl.Size = New System.Drawing.Size(496, 208)
    Me.cTabControl.TabIndex = 7
    '
    'cTabSettings
    '
    Me.cTabSettings.Location = New System.Drawing.Point(4, 25)
    Me.cTabSettings.Name = "cTabSettings"
    Me.cTabSettings.Size = New System.Drawing.Size(488, 179)
    Me.cTabSettings.TabIndex = 0
    Me.cTabSettings.Text = "Einstellungen"
    '
    'cTabLog
    '
    Me.cTabLog.Controls.Add(Me.cLogger)
    Me.cTabLog.Location = New System.Drawing.Point(4, 25)
    Me.cTabLog.Name = "cTabLog"
    Me.cTabLog.Size = New System.Drawing.Size(488, 179)
    Me.cTabLog.TabIndex = 1
    Me.cTabLog.Text = "Protokoll"
    '
    'cLogger
    '
    Me.cLogger.AutoDoEvents = False
    Me.cLogger.Dock = System.Windows.Forms.DockStyle.Fill
    Me.cLogger.Enabled = False
    Me.cLogger.ImageList = Me.cImageList
    Me.cLogger.Location = New System.Drawing.Point(0, 0)
    Me.cLogger.Name = "cLogger"
    Me.cLogger.Size = New System.Drawing.Size(488, 179)
    Me.cLogger.TabIndex = 0
    '
    'cImageList
    '
    Me.cImageList.ImageStream = CType(resources.GetObject("cImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.cImageList.TransparentColor = System.Drawing.Color.Transparent
    Me.cImageList.Images.SetKeyName(0, "")
    Me.cImageList.Images.SetKeyName(1, "")
    Me.cImageList.Images.SetKeyName(2, "")
    Me.cImageList.Images.SetKeyName(3, "")
    Me.cImageList.Images.SetKeyName(4, "")
    '
    'DataMigrationDialog
    '
    Me.AcceptButton = Me.cButtonOk
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.CancelButton = Me.cButtonCancel
    Me.ClientSize = New System.Drawing.Size(634, 322)
    Me.Controls.Add(Me.cTabControl)
    Me.Controls.Add(Me.cButtonCancel)
    Me.Controls.Add(Me.cLabelRowCount)
    Me.Controls.Add(Me.cLabelDestinationTableName)
    Me.Controls.Add(Me.cLabelRowCountLabel)
    Me.Controls.Add(Me.cLabelDestinationTableNameLabel)
    Me.Controls.Add(Me.cButtonOk)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MinimizeBox = False
    Me.Name = "DataMigrationDialog"
    Me.ShowInTaskbar = False
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Datenübernahme"
    Me.cTabControl.ResumeLayout(False)
    Me.cTabLog.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

End Class
