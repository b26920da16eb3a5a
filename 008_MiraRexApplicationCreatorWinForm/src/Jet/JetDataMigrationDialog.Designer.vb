Namespace Jet
Partial Class JetDataMigrationDialog
    Inherits DataMigrationDialog

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Protected WithEvents cDatabasePassword As MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
    Protected WithEvents cLabelSourceDatabaseName As MiraRex.WinForms.Controls.FullSelectLabel
    Protected WithEvents cSourceDatabaseName As MiraRex.WinForms.Controls.FileNameBox
    Protected WithEvents cLabelSystemDatabaseName As MiraRex.WinForms.Controls.FullSelectLabel
    Protected WithEvents cSystemDatabaseName As MiraRex.WinForms.Controls.FileNameBox
    Protected WithEvents cLabelLogOnName As MiraRex.WinForms.Controls.FullSelectLabel
    Protected WithEvents cLogOnName As MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
    Protected WithEvents cLabelLogOnPassword As MiraRex.WinForms.Controls.FullSelectLabel
    Protected WithEvents cLogOnPassword As MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
    Protected WithEvents cLabelDatabasePassword As MiraRex.WinForms.Controls.FullSelectLabel
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JetDataMigrationDialog))
        Me.cDatabasePassword = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox()
        Me.cLabelSourceDatabaseName = New MiraRex.WinForms.Controls.FullSelectLabel()
        Me.cSourceDatabaseName = New MiraRex.WinForms.Controls.FileNameBox()
        Me.cLabelSystemDatabaseName = New MiraRex.WinForms.Controls.FullSelectLabel()
        Me.cSystemDatabaseName = New MiraRex.WinForms.Controls.FileNameBox()
        Me.cLabelLogOnName = New MiraRex.WinForms.Controls.FullSelectLabel()
        Me.cLogOnName = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox()
        Me.cLabelLogOnPassword = New MiraRex.WinForms.Controls.FullSelectLabel()
        Me.cLogOnPassword = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox()
        Me.cLabelDatabasePassword = New MiraRex.WinForms.Controls.FullSelectLabel()
        Me.cTabControl.SuspendLayout()
        Me.cTabSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'cButtonOk
        '
        Me.cButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cButtonOk.Location = New System.Drawing.Point(568, 16)
        Me.cButtonOk.TabIndex = 5
        '
        'cLabelDestinationTableNameLabel
        '
        Me.cLabelDestinationTableNameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cLabelDestinationTableNameLabel.TabIndex = 1
        '
        'cLabelRowCountLabel
        '
        Me.cLabelRowCountLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'cLabelDestinationTableName
        '
        Me.cLabelDestinationTableName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cLabelDestinationTableName.Size = New System.Drawing.Size(520, 23)
        Me.cLabelDestinationTableName.TabIndex = 2
        '
        'cLabelRowCount
        '
        Me.cLabelRowCount.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cLabelRowCount.Size = New System.Drawing.Size(520, 23)
        Me.cLabelRowCount.TabIndex = 4
        '
        'cButtonCancel
        '
        Me.cButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cButtonCancel.Location = New System.Drawing.Point(568, 56)
        '
        'cTabControl
        '
        Me.cTabControl.Size = New System.Drawing.Size(536, 208)
        Me.cTabControl.TabIndex = 0
        '
        'cTabSettings
        '
        Me.cTabSettings.Controls.Add(Me.cDatabasePassword)
        Me.cTabSettings.Controls.Add(Me.cLabelSourceDatabaseName)
        Me.cTabSettings.Controls.Add(Me.cSourceDatabaseName)
        Me.cTabSettings.Controls.Add(Me.cLabelSystemDatabaseName)
        Me.cTabSettings.Controls.Add(Me.cSystemDatabaseName)
        Me.cTabSettings.Controls.Add(Me.cLabelLogOnName)
        Me.cTabSettings.Controls.Add(Me.cLogOnName)
        Me.cTabSettings.Controls.Add(Me.cLabelLogOnPassword)
        Me.cTabSettings.Controls.Add(Me.cLogOnPassword)
        Me.cTabSettings.Controls.Add(Me.cLabelDatabasePassword)
        Me.cTabSettings.Size = New System.Drawing.Size(528, 179)
        '
        'cLogger
        '
        Me.cLogger.Size = New System.Drawing.Size(488, 182)
        '
        'cImageList
        '
        Me.cImageList.ImageStream = CType(resources.GetObject("cImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.cImageList.Images.SetKeyName(0, "")
        Me.cImageList.Images.SetKeyName(1, "")
        Me.cImageList.Images.SetKeyName(2, "")
        Me.cImageList.Images.SetKeyName(3, "")
        Me.cImageList.Images.SetKeyName(4, "")
        '
        'cDatabasePassword
        '
        Me.cDatabasePassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cDatabasePassword.DatabaseValue = resources.GetObject("cDatabasePassword.DatabaseValue")
        Me.cDatabasePassword.Field = Nothing
        Me.cDatabasePassword.Location = New System.Drawing.Point(159, 144)
        Me.cDatabasePassword.Name = "cDatabasePassword"
        Me.cDatabasePassword.NoEdit = False
        Me.cDatabasePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.cDatabasePassword.Size = New System.Drawing.Size(362, 22)
        Me.cDatabasePassword.TabIndex = 9
        '
        'cLabelSourceDatabaseName
        '
        Me.cLabelSourceDatabaseName.FilledWithPoints = False
        Me.cLabelSourceDatabaseName.Location = New System.Drawing.Point(3, 16)
        Me.cLabelSourceDatabaseName.Name = "cLabelSourceDatabaseName"
        Me.cLabelSourceDatabaseName.Size = New System.Drawing.Size(150, 23)
        Me.cLabelSourceDatabaseName.TabIndex = 0
        Me.cLabelSourceDatabaseName.Text = "&Quelldatenbank:"
        '
        'cSourceDatabaseName
        '
        Me.cSourceDatabaseName.AllowDrop = True
        Me.cSourceDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cSourceDatabaseName.BrowseDialogTitle = ""
        Me.cSourceDatabaseName.BrowseEnabled = True
        Me.cSourceDatabaseName.BrowseSymbol = MiraRex.WinForms.Controls.ReferenceBox.BrowseSymbolStyle.Follow
        Me.cSourceDatabaseName.BrowseVisible = True
        Me.cSourceDatabaseName.ButtonDirection = MiraRex.WinForms.Controls.ReferenceBox.ButtonDirectionStyle.Horizontal
        Me.cSourceDatabaseName.CheckFileExists = True
        Me.cSourceDatabaseName.CheckPathExists = True
        Me.cSourceDatabaseName.ClearEnabled = False
        Me.cSourceDatabaseName.ClearVisible = False
        Me.cSourceDatabaseName.DBFileName = resources.GetObject("cSourceDatabaseName.DBFileName")
        Me.cSourceDatabaseName.FileName = ""
        Me.cSourceDatabaseName.Filter = "Access MDB Datenbanken|*.mdb|Access ACCDB Datenbanken|*.accdb|Alle Dateien|*.*"
        Me.cSourceDatabaseName.InitialDirectory = ""
        Me.cSourceDatabaseName.Location = New System.Drawing.Point(159, 16)
        Me.cSourceDatabaseName.Mode = MiraRex.WinForms.Controls.FileNameBox.FileMode.Open
        Me.cSourceDatabaseName.Name = "cSourceDatabaseName"
        Me.cSourceDatabaseName.OverwritePrompt = True
        Me.cSourceDatabaseName.SearchEnabled = True
        Me.cSourceDatabaseName.SearchSymbol = MiraRex.WinForms.Controls.ReferenceBox.SearchSymbolStyle.Search
        Me.cSourceDatabaseName.SearchVisible = True
        Me.cSourceDatabaseName.Size = New System.Drawing.Size(362, 24)
        Me.cSourceDatabaseName.TabIndex = 1
        '
        'cLabelSystemDatabaseName
        '
        Me.cLabelSystemDatabaseName.FilledWithPoints = False
        Me.cLabelSystemDatabaseName.Location = New System.Drawing.Point(3, 48)
        Me.cLabelSystemDatabaseName.Name = "cLabelSystemDatabaseName"
        Me.cLabelSystemDatabaseName.Size = New System.Drawing.Size(150, 23)
        Me.cLabelSystemDatabaseName.TabIndex = 2
        Me.cLabelSystemDatabaseName.Text = "&Systemdatenbank:"
        '
        'cSystemDatabaseName
        '
        Me.cSystemDatabaseName.AllowDrop = True
        Me.cSystemDatabaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cSystemDatabaseName.BrowseDialogTitle = ""
        Me.cSystemDatabaseName.BrowseEnabled = True
        Me.cSystemDatabaseName.BrowseSymbol = MiraRex.WinForms.Controls.ReferenceBox.BrowseSymbolStyle.Follow
        Me.cSystemDatabaseName.BrowseVisible = True
        Me.cSystemDatabaseName.ButtonDirection = MiraRex.WinForms.Controls.ReferenceBox.ButtonDirectionStyle.Horizontal
        Me.cSystemDatabaseName.CheckFileExists = True
        Me.cSystemDatabaseName.CheckPathExists = True
        Me.cSystemDatabaseName.ClearEnabled = False
        Me.cSystemDatabaseName.ClearVisible = False
        Me.cSystemDatabaseName.DBFileName = resources.GetObject("cSystemDatabaseName.DBFileName")
        Me.cSystemDatabaseName.FileName = ""
        Me.cSystemDatabaseName.Filter = "Systemdatenbanken|*.mdw|Alle Dateien|*.*"
        Me.cSystemDatabaseName.InitialDirectory = ""
        Me.cSystemDatabaseName.Location = New System.Drawing.Point(159, 48)
        Me.cSystemDatabaseName.Mode = MiraRex.WinForms.Controls.FileNameBox.FileMode.Open
        Me.cSystemDatabaseName.Name = "cSystemDatabaseName"
        Me.cSystemDatabaseName.OverwritePrompt = True
        Me.cSystemDatabaseName.SearchEnabled = True
        Me.cSystemDatabaseName.SearchSymbol = MiraRex.WinForms.Controls.ReferenceBox.SearchSymbolStyle.Search
        Me.cSystemDatabaseName.SearchVisible = True
        Me.cSystemDatabaseName.Size = New System.Drawing.Size(362, 24)
        Me.cSystemDatabaseName.TabIndex = 3
        '
        'cLabelLogOnName
        '
        Me.cLabelLogOnName.FilledWithPoints = False
        Me.cLabelLogOnName.Location = New System.Drawing.Point(3, 80)
        Me.cLabelLogOnName.Name = "cLabelLogOnName"
        Me.cLabelLogOnName.Size = New System.Drawing.Size(150, 23)
        Me.cLabelLogOnName.TabIndex = 4
        Me.cLabelLogOnName.Text = "&Anmeldename:"
        '
        'cLogOnName
        '
        Me.cLogOnName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cLogOnName.DatabaseValue = resources.GetObject("cLogOnName.DatabaseValue")
        Me.cLogOnName.Field = Nothing
        Me.cLogOnName.Location = New System.Drawing.Point(159, 80)
        Me.cLogOnName.Name = "cLogOnName"
        Me.cLogOnName.NoEdit = False
        Me.cLogOnName.Size = New System.Drawing.Size(362, 22)
        Me.cLogOnName.TabIndex = 5
        '
        'cLabelLogOnPassword
        '
        Me.cLabelLogOnPassword.FilledWithPoints = False
        Me.cLabelLogOnPassword.Location = New System.Drawing.Point(3, 112)
        Me.cLabelLogOnPassword.Name = "cLabelLogOnPassword"
        Me.cLabelLogOnPassword.Size = New System.Drawing.Size(150, 23)
        Me.cLabelLogOnPassword.TabIndex = 6
        Me.cLabelLogOnPassword.Text = "A&nmeldekennwort:"
        '
        'cLogOnPassword
        '
        Me.cLogOnPassword.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cLogOnPassword.DatabaseValue = resources.GetObject("cLogOnPassword.DatabaseValue")
        Me.cLogOnPassword.Field = Nothing
        Me.cLogOnPassword.Location = New System.Drawing.Point(159, 112)
        Me.cLogOnPassword.Name = "cLogOnPassword"
        Me.cLogOnPassword.NoEdit = False
        Me.cLogOnPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.cLogOnPassword.Size = New System.Drawing.Size(362, 22)
        Me.cLogOnPassword.TabIndex = 7
        '
        'cLabelDatabasePassword
        '
        Me.cLabelDatabasePassword.FilledWithPoints = False
        Me.cLabelDatabasePassword.Location = New System.Drawing.Point(3, 144)
        Me.cLabelDatabasePassword.Name = "cLabelDatabasePassword"
        Me.cLabelDatabasePassword.Size = New System.Drawing.Size(150, 23)
        Me.cLabelDatabasePassword.TabIndex = 8
        Me.cLabelDatabasePassword.Text = "&Datenbankkennwort:"
        '
        'JetDataMigrationDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(674, 322)
        Me.Name = "JetDataMigrationDialog"
        Me.Text = "Jet-Datenübernahme von Version 2.0"
        Me.cTabControl.ResumeLayout(False)
        Me.cTabSettings.ResumeLayout(False)
        Me.cTabSettings.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
