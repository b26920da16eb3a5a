<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdHocAnalysisQueryDesignerDialog
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdHocAnalysisQueryDesignerDialog))
        Me.COK = New System.Windows.Forms.Button
        Me.CCancel = New System.Windows.Forms.Button
        Me.CSplitContainer = New System.Windows.Forms.SplitContainer
        Me.CAdHocAnalysisQueryDesignerControl = New MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryDesignerControl
        Me.CAdHocAnalysisQueryExecutionControl = New MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl
        Me.CExecute = New System.Windows.Forms.Button
        Me.CPersistAppearanceButton = New MiraRex.WinForms.Controls.PersistAppearanceButton
        Me.CCopy = New System.Windows.Forms.Button
        Me.CLiveLink = New System.Windows.Forms.Button
        Me.ButtonMenuCopyCode = New MiraRex.WinForms.Controls.ButtonMenu
        Me.OptionItemCopyCodeVB = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionItemCopyCodeSQL = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionItemCopyCodeXML = New System.Windows.Forms.ToolStripMenuItem
        Me.VisualBasic = New System.Windows.Forms.MenuItem
        Me.SQLStatement = New System.Windows.Forms.MenuItem
        Me.XMLDefinition = New System.Windows.Forms.MenuItem
        CType(Me.CSplitContainer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CSplitContainer.Panel1.SuspendLayout()
        Me.CSplitContainer.Panel2.SuspendLayout()
        Me.CSplitContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'COK
        '
        Me.COK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.COK.Location = New System.Drawing.Point(556, 513)
        Me.COK.Name = "COK"
        Me.COK.Size = New System.Drawing.Size(96, 32)
        Me.COK.TabIndex = 4
        Me.COK.Text = "OK"
        Me.COK.UseVisualStyleBackColor = True
        '
        'CCancel
        '
        Me.CCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CCancel.Location = New System.Drawing.Point(656, 513)
        Me.CCancel.Name = "CCancel"
        Me.CCancel.Size = New System.Drawing.Size(96, 32)
        Me.CCancel.TabIndex = 5
        Me.CCancel.Text = "Abbrechen"
        Me.CCancel.UseVisualStyleBackColor = True
        '
        'CSplitContainer
        '
        Me.CSplitContainer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CSplitContainer.Location = New System.Drawing.Point(12, 12)
        Me.CSplitContainer.Name = "CSplitContainer"
        Me.CSplitContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'CSplitContainer.Panel1
        '
        Me.CSplitContainer.Panel1.Controls.Add(Me.CAdHocAnalysisQueryDesignerControl)
        '
        'CSplitContainer.Panel2
        '
        Me.CSplitContainer.Panel2.Controls.Add(Me.CAdHocAnalysisQueryExecutionControl)
        Me.CSplitContainer.Size = New System.Drawing.Size(758, 495)
        Me.CSplitContainer.SplitterDistance = 320
        Me.CSplitContainer.TabIndex = 0
        '
        'CAdHocAnalysisQueryDesignerControl
        '
        Me.CAdHocAnalysisQueryDesignerControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CAdHocAnalysisQueryDesignerControl.Location = New System.Drawing.Point(0, 0)
        Me.CAdHocAnalysisQueryDesignerControl.Margin = New System.Windows.Forms.Padding(2)
        Me.CAdHocAnalysisQueryDesignerControl.Name = "CAdHocAnalysisQueryDesignerControl"
        Me.CAdHocAnalysisQueryDesignerControl.QueryDefinition = Nothing
        Me.CAdHocAnalysisQueryDesignerControl.Size = New System.Drawing.Size(758, 320)
        Me.CAdHocAnalysisQueryDesignerControl.TabIndex = 0
        '
        'CAdHocAnalysisQueryExecutionControl
        '
        Me.CAdHocAnalysisQueryExecutionControl.ColumnAutoSizeStyle = MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl.AutoSizeStyle.UserDefined
        Me.CAdHocAnalysisQueryExecutionControl.DisplayMaxRowsSettings = True
        Me.CAdHocAnalysisQueryExecutionControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CAdHocAnalysisQueryExecutionControl.EnableBrowsing = False
        Me.CAdHocAnalysisQueryExecutionControl.KeepUnformattedData = False
        Me.CAdHocAnalysisQueryExecutionControl.Location = New System.Drawing.Point(0, 0)
        Me.CAdHocAnalysisQueryExecutionControl.Margin = New System.Windows.Forms.Padding(2)
        Me.CAdHocAnalysisQueryExecutionControl.Name = "CAdHocAnalysisQueryExecutionControl"
        Me.CAdHocAnalysisQueryExecutionControl.QueryDefinition = Nothing
        Me.CAdHocAnalysisQueryExecutionControl.SelectFullRowsOnly = False
        Me.CAdHocAnalysisQueryExecutionControl.Size = New System.Drawing.Size(758, 171)
        Me.CAdHocAnalysisQueryExecutionControl.TabIndex = 0
        '
        'CExecute
        '
        Me.CExecute.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CExecute.Location = New System.Drawing.Point(12, 513)
        Me.CExecute.Name = "CExecute"
        Me.CExecute.Size = New System.Drawing.Size(156, 32)
        Me.CExecute.TabIndex = 0
        Me.CExecute.Text = "Abfrage ausführen"
        Me.CExecute.UseVisualStyleBackColor = True
        '
        'CPersistAppearanceButton
        '
        Me.CPersistAppearanceButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CPersistAppearanceButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CPersistAppearanceButton.Location = New System.Drawing.Point(758, 533)
        Me.CPersistAppearanceButton.Name = "CPersistAppearanceButton"
        Me.CPersistAppearanceButton.Size = New System.Drawing.Size(24, 24)
        Me.CPersistAppearanceButton.TabIndex = 6
        Me.CPersistAppearanceButton.TabStop = False
        '
        'CCopy
        '
        Me.CCopy.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CCopy.Enabled = False
        Me.CCopy.Location = New System.Drawing.Point(173, 513)
        Me.CCopy.Name = "CCopy"
        Me.CCopy.Size = New System.Drawing.Size(96, 32)
        Me.CCopy.TabIndex = 1
        Me.CCopy.Text = "Kopieren"
        Me.CCopy.UseVisualStyleBackColor = True
        '
        'CLiveLink
        '
        Me.CLiveLink.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CLiveLink.Location = New System.Drawing.Point(275, 513)
        Me.CLiveLink.Name = "CLiveLink"
        Me.CLiveLink.Size = New System.Drawing.Size(156, 32)
        Me.CLiveLink.TabIndex = 2
        Me.CLiveLink.Text = "Live-Verknüpfung..."
        Me.CLiveLink.UseVisualStyleBackColor = True
        '
        'ButtonMenuCopyCode
        '
        Me.ButtonMenuCopyCode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonMenuCopyCode.Location = New System.Drawing.Point(438, 513)
        Me.ButtonMenuCopyCode.Name = "ButtonMenuCopyCode"
        Me.ButtonMenuCopyCode.Size = New System.Drawing.Size(112, 32)
        Me.ButtonMenuCopyCode.TabIndex = 3
        Me.ButtonMenuCopyCode.Text = "Code &kopieren"
        Me.ButtonMenuCopyCode.UseVisualStyleBackColor = True
        Me.ButtonMenuCopyCode.Visible = False
        '
        'OptionItemCopyCodeVB
        '
        Me.OptionItemCopyCodeVB.Text = "Visual Basic"
        '
        'OptionItemCopyCodeSQL
        '
        Me.OptionItemCopyCodeSQL.Text = "SQL"
        '
        'OptionItemCopyCodeXML
        '
        Me.OptionItemCopyCodeXML.Text = "XML"
        '
        'VisualBasic
        '
        Me.VisualBasic.Index = -1
        Me.VisualBasic.Text = ""
        '
        'SQLStatement
        '
        Me.SQLStatement.Index = -1
        Me.SQLStatement.Text = ""
        '
        'XMLDefinition
        '
        Me.XMLDefinition.Index = -1
        Me.XMLDefinition.Text = ""
        '
        'AdHocAnalysisQueryDesignerDialog
        '
        Me.AcceptButton = Me.CExecute
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(782, 557)
        Me.Controls.Add(Me.ButtonMenuCopyCode)
        Me.Controls.Add(Me.CLiveLink)
        Me.Controls.Add(Me.CCopy)
        Me.Controls.Add(Me.CPersistAppearanceButton)
        Me.Controls.Add(Me.CExecute)
        Me.Controls.Add(Me.CSplitContainer)
        Me.Controls.Add(Me.CCancel)
        Me.Controls.Add(Me.COK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AdHocAnalysisQueryDesignerDialog"
        Me.ShowInTaskbar = False
        Me.Text = "Abfrageentwurf"
        Me.CSplitContainer.Panel1.ResumeLayout(False)
        Me.CSplitContainer.Panel2.ResumeLayout(False)
        CType(Me.CSplitContainer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CSplitContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CAdHocAnalysisQueryDesignerControl As AdHocAnalysisQueryDesignerControl
    Friend WithEvents COK As System.Windows.Forms.Button
    Friend WithEvents CCancel As System.Windows.Forms.Button
    Friend WithEvents CSplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents CAdHocAnalysisQueryExecutionControl As MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl
    Friend WithEvents CExecute As System.Windows.Forms.Button
    Friend WithEvents CPersistAppearanceButton As MiraRex.WinForms.Controls.PersistAppearanceButton
    Friend WithEvents CCopy As System.Windows.Forms.Button
    Friend WithEvents CLiveLink As System.Windows.Forms.Button
    Friend WithEvents ButtonMenuCopyCode As MiraRex.WinForms.Controls.ButtonMenu
    Friend WithEvents OptionItemCopyCodeVB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionItemCopyCodeSQL As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionItemCopyCodeXML As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VisualBasic As System.Windows.Forms.MenuItem
    Friend WithEvents SQLStatement As System.Windows.Forms.MenuItem
    Friend WithEvents XMLDefinition As System.Windows.Forms.MenuItem
End Class
