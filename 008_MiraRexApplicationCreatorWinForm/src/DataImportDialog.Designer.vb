<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataImportDialog
    Inherits MiraRex.WinForms.StandardForms.VisualStyleForm

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ShortcutGenerator1 As MiraRex.WinForms.StandardForms.ShortcutGenerator = New MiraRex.WinForms.StandardForms.ShortcutGenerator
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataImportDialog))
        Me.CTabs = New System.Windows.Forms.TabControl
        Me.CTabFieldEntry = New System.Windows.Forms.TabPage
        Me.CFieldEntry = New MiraRex.ApplicationCreator.WinForms.FieldEntry
        Me.CTabLog = New System.Windows.Forms.TabPage
        Me.CLogger = New MiraRex.WinForms.Controls.HierarchicalLogger
        Me.CTabErrors = New System.Windows.Forms.TabPage
        Me.CErrors = New System.Windows.Forms.ListBox
        Me.COKButton = New System.Windows.Forms.Button
        Me.CCancelButton = New System.Windows.Forms.Button
        Me.CCopy = New System.Windows.Forms.Button
        Me.CTabs.SuspendLayout()
        Me.CTabFieldEntry.SuspendLayout()
        Me.CTabLog.SuspendLayout()
        Me.CTabErrors.SuspendLayout()
        Me.SuspendLayout()
        '
        'CTabs
        '
        Me.CTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CTabs.Controls.Add(Me.CTabFieldEntry)
        Me.CTabs.Controls.Add(Me.CTabLog)
        Me.CTabs.Controls.Add(Me.CTabErrors)
        Me.CTabs.Location = New System.Drawing.Point(12, 12)
        Me.CTabs.Name = "CTabs"
        Me.CTabs.SelectedIndex = 0
        Me.CTabs.Size = New System.Drawing.Size(548, 352)
        Me.CTabs.TabIndex = 0
        '
        'CTabFieldEntry
        '
        Me.CTabFieldEntry.Controls.Add(Me.CFieldEntry)
        Me.CTabFieldEntry.Location = New System.Drawing.Point(4, 25)
        Me.CTabFieldEntry.Name = "CTabFieldEntry"
        Me.CTabFieldEntry.Padding = New System.Windows.Forms.Padding(3)
        Me.CTabFieldEntry.Size = New System.Drawing.Size(540, 323)
        Me.CTabFieldEntry.TabIndex = 0
        Me.CTabFieldEntry.Text = "Datenquelle"
        Me.CTabFieldEntry.UseVisualStyleBackColor = True
        '
        'CFieldEntry
        '
        Me.CFieldEntry.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CFieldEntry.AutoScroll = True
        Me.CFieldEntry.Description = ""
        Me.CFieldEntry.ForcedMinLabelWidth = 0
        Me.CFieldEntry.Location = New System.Drawing.Point(6, 6)
        Me.CFieldEntry.Name = "CFieldEntry"
        Me.CFieldEntry.ShortcutGenerator = ShortcutGenerator1
        Me.CFieldEntry.Size = New System.Drawing.Size(528, 311)
        Me.CFieldEntry.TabIndex = 0
        '
        'CTabLog
        '
        Me.CTabLog.Controls.Add(Me.CLogger)
        Me.CTabLog.Location = New System.Drawing.Point(4, 25)
        Me.CTabLog.Name = "CTabLog"
        Me.CTabLog.Padding = New System.Windows.Forms.Padding(3)
        Me.CTabLog.Size = New System.Drawing.Size(540, 323)
        Me.CTabLog.TabIndex = 1
        Me.CTabLog.Text = "Protokoll"
        Me.CTabLog.UseVisualStyleBackColor = True
        '
        'CLogger
        '
        Me.CLogger.AutoDoEvents = False
        Me.CLogger.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CLogger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CLogger.ImageList = Nothing
        Me.CLogger.Location = New System.Drawing.Point(3, 3)
        Me.CLogger.Name = "CLogger"
        Me.CLogger.Size = New System.Drawing.Size(534, 317)
        Me.CLogger.TabIndex = 0
        '
        'CTabErrors
        '
        Me.CTabErrors.Controls.Add(Me.CErrors)
        Me.CTabErrors.Location = New System.Drawing.Point(4, 25)
        Me.CTabErrors.Name = "CTabErrors"
        Me.CTabErrors.Size = New System.Drawing.Size(540, 323)
        Me.CTabErrors.TabIndex = 2
        Me.CTabErrors.Text = "Fehler"
        Me.CTabErrors.UseVisualStyleBackColor = True
        '
        'CErrors
        '
        Me.CErrors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CErrors.FormattingEnabled = True
        Me.CErrors.ItemHeight = 16
        Me.CErrors.Location = New System.Drawing.Point(0, 0)
        Me.CErrors.Name = "CErrors"
        Me.CErrors.Size = New System.Drawing.Size(540, 308)
        Me.CErrors.TabIndex = 0
        '
        'COKButton
        '
        Me.COKButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COKButton.Location = New System.Drawing.Point(566, 12)
        Me.COKButton.Name = "COKButton"
        Me.COKButton.Size = New System.Drawing.Size(100, 32)
        Me.COKButton.TabIndex = 1
        Me.COKButton.Text = "OK"
        Me.COKButton.UseVisualStyleBackColor = True
        '
        'CCancelButton
        '
        Me.CCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CCancelButton.Location = New System.Drawing.Point(566, 50)
        Me.CCancelButton.Name = "CCancelButton"
        Me.CCancelButton.Size = New System.Drawing.Size(100, 32)
        Me.CCancelButton.TabIndex = 2
        Me.CCancelButton.Text = "Abbrechen"
        Me.CCancelButton.UseVisualStyleBackColor = True
        '
        'CCopy
        '
        Me.CCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCopy.Enabled = False
        Me.CCopy.Location = New System.Drawing.Point(566, 102)
        Me.CCopy.Name = "CCopy"
        Me.CCopy.Size = New System.Drawing.Size(100, 32)
        Me.CCopy.TabIndex = 3
        Me.CCopy.Text = "Kopieren"
        Me.CCopy.UseVisualStyleBackColor = True
        '
        'DataImportDialog
        '
        Me.AcceptButton = Me.COKButton
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.CCancelButton
        Me.ClientSize = New System.Drawing.Size(678, 376)
        Me.Controls.Add(Me.CCopy)
        Me.Controls.Add(Me.CCancelButton)
        Me.Controls.Add(Me.COKButton)
        Me.Controls.Add(Me.CTabs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "DataImportDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Daten importieren"
        Me.CTabs.ResumeLayout(False)
        Me.CTabFieldEntry.ResumeLayout(False)
        Me.CTabLog.ResumeLayout(False)
        Me.CTabErrors.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CTabs As System.Windows.Forms.TabControl
    Friend WithEvents CTabFieldEntry As System.Windows.Forms.TabPage
    Friend WithEvents CTabLog As System.Windows.Forms.TabPage
    Friend WithEvents COKButton As System.Windows.Forms.Button
    Friend WithEvents CCancelButton As System.Windows.Forms.Button
    Friend WithEvents CLogger As MiraRex.WinForms.Controls.HierarchicalLogger
    Friend WithEvents CTabErrors As System.Windows.Forms.TabPage
    Friend WithEvents CErrors As System.Windows.Forms.ListBox
    Friend WithEvents CCopy As System.Windows.Forms.Button
    Protected WithEvents CFieldEntry As MiraRex.ApplicationCreator.WinForms.FieldEntry
End Class
