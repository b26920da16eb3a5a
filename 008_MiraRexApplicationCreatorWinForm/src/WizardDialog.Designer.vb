<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardDialog
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                For Each objControl As Control In Me.CStepControlPanel.Controls.Cast(Of Control)().ToArray()
                    objControl.Dispose()
                Next
                Me.CStepControlPanel.Controls.Clear()
                Me.myWizard = Nothing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardDialog))
        Me.CStepNumber = New System.Windows.Forms.Label()
        Me.CTitle = New System.Windows.Forms.Label()
        Me.CAbort = New System.Windows.Forms.Button()
        Me.CFinish = New System.Windows.Forms.Button()
        Me.CForward = New System.Windows.Forms.Button()
        Me.CBack = New System.Windows.Forms.Button()
        Me.CStepControlPanel = New System.Windows.Forms.Panel()
        Me.CtlTableLayoutPanelMain = New System.Windows.Forms.TableLayoutPanel()
        Me.CtlTableLayoutPanelBottom = New System.Windows.Forms.TableLayoutPanel()
        Me.CtlPersistAppearanceButton = New MiraRex.WinForms.Controls.PersistAppearanceButton()
        Me.CTitlePanel = New System.Windows.Forms.TableLayoutPanel()
        Me.CtlTableLayoutPanelMain.SuspendLayout()
        Me.CtlTableLayoutPanelBottom.SuspendLayout()
        Me.CTitlePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CStepNumber
        '
        Me.CStepNumber.AutoSize = True
        Me.CStepNumber.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CStepNumber.Location = New System.Drawing.Point(740, 17)
        Me.CStepNumber.Margin = New System.Windows.Forms.Padding(12)
        Me.CStepNumber.Name = "CStepNumber"
        Me.CStepNumber.Size = New System.Drawing.Size(1, 13)
        Me.CStepNumber.TabIndex = 1
        Me.CStepNumber.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'CTitle
        '
        Me.CTitle.AutoSize = True
        Me.CTitle.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CTitle.Location = New System.Drawing.Point(12, 12)
        Me.CTitle.Margin = New System.Windows.Forms.Padding(12)
        Me.CTitle.Name = "CTitle"
        Me.CTitle.Size = New System.Drawing.Size(728, 24)
        Me.CTitle.TabIndex = 0
        '
        'CAbort
        '
        Me.CAbort.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CAbort.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CAbort.Location = New System.Drawing.Point(370, 0)
        Me.CAbort.Margin = New System.Windows.Forms.Padding(6, 0, 12, 12)
        Me.CAbort.Name = "CAbort"
        Me.CAbort.Size = New System.Drawing.Size(100, 28)
        Me.CAbort.TabIndex = 3
        Me.CAbort.Text = "Abbrechen"
        Me.CAbort.UseVisualStyleBackColor = True
        '
        'CFinish
        '
        Me.CFinish.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CFinish.Enabled = False
        Me.CFinish.Location = New System.Drawing.Point(230, 0)
        Me.CFinish.Margin = New System.Windows.Forms.Padding(6, 0, 6, 12)
        Me.CFinish.Name = "CFinish"
        Me.CFinish.Size = New System.Drawing.Size(128, 28)
        Me.CFinish.TabIndex = 2
        Me.CFinish.Text = "&Fertigstellen"
        Me.CFinish.UseVisualStyleBackColor = True
        '
        'CForward
        '
        Me.CForward.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CForward.Enabled = False
        Me.CForward.Location = New System.Drawing.Point(118, 0)
        Me.CForward.Margin = New System.Windows.Forms.Padding(6, 0, 6, 12)
        Me.CForward.Name = "CForward"
        Me.CForward.Size = New System.Drawing.Size(100, 28)
        Me.CForward.TabIndex = 1
        Me.CForward.Text = "&Weiter >"
        Me.CForward.UseVisualStyleBackColor = True
        '
        'CBack
        '
        Me.CBack.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CBack.Enabled = False
        Me.CBack.Location = New System.Drawing.Point(6, 0)
        Me.CBack.Margin = New System.Windows.Forms.Padding(6, 0, 6, 12)
        Me.CBack.Name = "CBack"
        Me.CBack.Size = New System.Drawing.Size(100, 28)
        Me.CBack.TabIndex = 0
        Me.CBack.Text = "< &Zurück"
        Me.CBack.UseVisualStyleBackColor = True
        '
        'CStepControlPanel
        '
        Me.CStepControlPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CStepControlPanel.Location = New System.Drawing.Point(0, 36)
        Me.CStepControlPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CStepControlPanel.Name = "CStepControlPanel"
        Me.CStepControlPanel.Padding = New System.Windows.Forms.Padding(12)
        Me.CStepControlPanel.Size = New System.Drawing.Size(752, 425)
        Me.CStepControlPanel.TabIndex = 1
        '
        'CtlTableLayoutPanelMain
        '
        Me.CtlTableLayoutPanelMain.ColumnCount = 1
        Me.CtlTableLayoutPanelMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlTableLayoutPanelMain.Controls.Add(Me.CTitlePanel, 0, 0)
        Me.CtlTableLayoutPanelMain.Controls.Add(Me.CStepControlPanel, 0, 1)
        Me.CtlTableLayoutPanelMain.Controls.Add(Me.CtlTableLayoutPanelBottom, 0, 2)
        Me.CtlTableLayoutPanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlTableLayoutPanelMain.Location = New System.Drawing.Point(0, 0)
        Me.CtlTableLayoutPanelMain.Margin = New System.Windows.Forms.Padding(0)
        Me.CtlTableLayoutPanelMain.Name = "CtlTableLayoutPanelMain"
        Me.CtlTableLayoutPanelMain.RowCount = 3
        Me.CtlTableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CtlTableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlTableLayoutPanelMain.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CtlTableLayoutPanelMain.Size = New System.Drawing.Size(752, 501)
        Me.CtlTableLayoutPanelMain.TabIndex = 3
        '
        'CtlTableLayoutPanelBottom
        '
        Me.CtlTableLayoutPanelBottom.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlTableLayoutPanelBottom.AutoSize = True
        Me.CtlTableLayoutPanelBottom.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CtlTableLayoutPanelBottom.ColumnCount = 5
        Me.CtlTableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CtlTableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CtlTableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CtlTableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CtlTableLayoutPanelBottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CtlTableLayoutPanelBottom.Controls.Add(Me.CBack, 0, 0)
        Me.CtlTableLayoutPanelBottom.Controls.Add(Me.CForward, 1, 0)
        Me.CtlTableLayoutPanelBottom.Controls.Add(Me.CFinish, 2, 0)
        Me.CtlTableLayoutPanelBottom.Controls.Add(Me.CAbort, 3, 0)
        Me.CtlTableLayoutPanelBottom.Controls.Add(Me.CtlPersistAppearanceButton, 4, 0)
        Me.CtlTableLayoutPanelBottom.Location = New System.Drawing.Point(246, 461)
        Me.CtlTableLayoutPanelBottom.Margin = New System.Windows.Forms.Padding(0)
        Me.CtlTableLayoutPanelBottom.Name = "CtlTableLayoutPanelBottom"
        Me.CtlTableLayoutPanelBottom.RowCount = 1
        Me.CtlTableLayoutPanelBottom.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CtlTableLayoutPanelBottom.Size = New System.Drawing.Size(506, 40)
        Me.CtlTableLayoutPanelBottom.TabIndex = 2
        '
        'CtlPersistAppearanceButton
        '
        Me.CtlPersistAppearanceButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlPersistAppearanceButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtlPersistAppearanceButton.Location = New System.Drawing.Point(482, 16)
        Me.CtlPersistAppearanceButton.Margin = New System.Windows.Forms.Padding(0)
        Me.CtlPersistAppearanceButton.Name = "CtlPersistAppearanceButton"
        Me.CtlPersistAppearanceButton.Size = New System.Drawing.Size(24, 24)
        Me.CtlPersistAppearanceButton.TabIndex = 3
        Me.CtlPersistAppearanceButton.TabStop = False
        '
        'CTitlePanel
        '
        Me.CTitlePanel.AutoSize = True
        Me.CTitlePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CTitlePanel.BackColor = System.Drawing.SystemColors.Window
        Me.CTitlePanel.ColumnCount = 2
        Me.CTitlePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CTitlePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CTitlePanel.Controls.Add(Me.CStepNumber, 1, 0)
        Me.CTitlePanel.Controls.Add(Me.CTitle, 0, 0)
        Me.CTitlePanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CTitlePanel.Location = New System.Drawing.Point(0, 0)
        Me.CTitlePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CTitlePanel.Name = "CTitlePanel"
        Me.CTitlePanel.RowCount = 1
        Me.CTitlePanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CTitlePanel.Size = New System.Drawing.Size(752, 36)
        Me.CTitlePanel.TabIndex = 4
        '
        'WizardDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CAbort
        Me.ClientSize = New System.Drawing.Size(752, 501)
        Me.Controls.Add(Me.CtlTableLayoutPanelMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(768, 540)
        Me.Name = "WizardDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Assistent"
        Me.CtlTableLayoutPanelMain.ResumeLayout(False)
        Me.CtlTableLayoutPanelMain.PerformLayout()
        Me.CtlTableLayoutPanelBottom.ResumeLayout(False)
        Me.CTitlePanel.ResumeLayout(False)
        Me.CTitlePanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CStepNumber As System.Windows.Forms.Label
    Friend WithEvents CTitle As System.Windows.Forms.Label
    Friend WithEvents CAbort As System.Windows.Forms.Button
    Friend WithEvents CFinish As System.Windows.Forms.Button
    Friend WithEvents CForward As System.Windows.Forms.Button
    Friend WithEvents CBack As System.Windows.Forms.Button
    Friend WithEvents CStepControlPanel As System.Windows.Forms.Panel
    Friend WithEvents CtlTableLayoutPanelMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CtlTableLayoutPanelBottom As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CtlPersistAppearanceButton As MiraRex.WinForms.Controls.PersistAppearanceButton
    Friend WithEvents CTitlePanel As System.Windows.Forms.TableLayoutPanel

End Class
