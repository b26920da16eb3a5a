<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogAndFinishWorkWizardStepControl
    Inherits WizardStepControlWithShortcutGeneratorBase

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
        Me.CtlDescription = New System.Windows.Forms.Label
        Me.CtlLogger = New MiraRex.WinForms.Controls.HierarchicalLogger
        Me.CtlCopy = New System.Windows.Forms.Button
        Me.CtlProgressBar = New System.Windows.Forms.ProgressBar
        Me.CtlStatusText = New System.Windows.Forms.TextBox
        Me.CtlTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.CtlTableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtlDescription
        '
        Me.CtlDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlDescription.AutoSize = True
        Me.CtlTableLayoutPanel.SetColumnSpan(Me.CtlDescription, 3)
        Me.CtlDescription.Location = New System.Drawing.Point(2, 0)
        Me.CtlDescription.Margin = New System.Windows.Forms.Padding(2, 0, 2, 10)
        Me.CtlDescription.Name = "CtlDescription"
        Me.CtlDescription.Size = New System.Drawing.Size(446, 13)
        Me.CtlDescription.TabIndex = 0
        Me.CtlDescription.UseMnemonic = False
        '
        'CtlLogger
        '
        Me.CtlLogger.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlLogger.AutoDoEvents = False
        Me.CtlLogger.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.CtlTableLayoutPanel.SetColumnSpan(Me.CtlLogger, 3)
        Me.CtlLogger.ImageList = Nothing
        Me.CtlLogger.Location = New System.Drawing.Point(2, 25)
        Me.CtlLogger.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlLogger.Name = "CtlLogger"
        Me.CtlLogger.Size = New System.Drawing.Size(446, 268)
        Me.CtlLogger.TabIndex = 1
        '
        'CtlCopy
        '
        Me.CtlCopy.AutoSize = True
        Me.CtlCopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlCopy.Location = New System.Drawing.Point(2, 297)
        Me.CtlCopy.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlCopy.Name = "CtlCopy"
        Me.CtlCopy.Size = New System.Drawing.Size(112, 26)
        Me.CtlCopy.TabIndex = 2
        Me.CtlCopy.Text = "Protokoll kopieren"
        Me.CtlCopy.UseVisualStyleBackColor = True
        '
        'CtlProgressBar
        '
        Me.CtlProgressBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlProgressBar.Location = New System.Drawing.Point(373, 300)
        Me.CtlProgressBar.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlProgressBar.Name = "CtlProgressBar"
        Me.CtlProgressBar.Size = New System.Drawing.Size(75, 19)
        Me.CtlProgressBar.TabIndex = 3
        Me.CtlProgressBar.Visible = False
        '
        'CtlStatusText
        '
        Me.CtlStatusText.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlStatusText.BackColor = System.Drawing.SystemColors.Control
        Me.CtlStatusText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CtlStatusText.Location = New System.Drawing.Point(126, 301)
        Me.CtlStatusText.Margin = New System.Windows.Forms.Padding(10, 2, 10, 2)
        Me.CtlStatusText.Multiline = True
        Me.CtlStatusText.Name = "CtlStatusText"
        Me.CtlStatusText.ReadOnly = True
        Me.CtlStatusText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CtlStatusText.Size = New System.Drawing.Size(235, 18)
        Me.CtlStatusText.TabIndex = 4
        Me.CtlStatusText.Visible = False
        '
        'CtlTableLayoutPanel
        '
        Me.CtlTableLayoutPanel.ColumnCount = 3
        Me.CtlTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CtlTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CtlTableLayoutPanel.Controls.Add(Me.CtlLogger, 0, 1)
        Me.CtlTableLayoutPanel.Controls.Add(Me.CtlDescription, 0, 0)
        Me.CtlTableLayoutPanel.Controls.Add(Me.CtlCopy, 0, 2)
        Me.CtlTableLayoutPanel.Controls.Add(Me.CtlProgressBar, 2, 2)
        Me.CtlTableLayoutPanel.Controls.Add(Me.CtlStatusText, 1, 2)
        Me.CtlTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.CtlTableLayoutPanel.Name = "CtlTableLayoutPanel"
        Me.CtlTableLayoutPanel.RowCount = 3
        Me.CtlTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CtlTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CtlTableLayoutPanel.Size = New System.Drawing.Size(450, 325)
        Me.CtlTableLayoutPanel.TabIndex = 5
        '
        'LogAndFinishWorkWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CtlTableLayoutPanel)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "LogAndFinishWorkWizardStepControl"
        Me.Size = New System.Drawing.Size(450, 325)
        Me.CtlTableLayoutPanel.ResumeLayout(False)
        Me.CtlTableLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlDescription As System.Windows.Forms.Label
    Friend WithEvents CtlLogger As MiraRex.WinForms.Controls.HierarchicalLogger
    Friend WithEvents CtlCopy As System.Windows.Forms.Button
    Friend WithEvents CtlProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents CtlStatusText As System.Windows.Forms.TextBox
    Friend WithEvents CtlTableLayoutPanel As System.Windows.Forms.TableLayoutPanel

End Class
