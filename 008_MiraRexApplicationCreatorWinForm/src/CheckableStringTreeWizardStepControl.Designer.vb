<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckableStringTreeWizardStepControl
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
        Me.CtlTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.CtlDescription = New System.Windows.Forms.Label()
        Me.CtlTree = New System.Windows.Forms.TreeView()
        Me.CCheckedCount = New System.Windows.Forms.Label()
        Me.CtlTableLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtlTableLayoutPanel
        '
        Me.CtlTableLayoutPanel.ColumnCount = 1
        Me.CtlTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.CtlTableLayoutPanel.Controls.Add(Me.CtlDescription, 0, 0)
        Me.CtlTableLayoutPanel.Controls.Add(Me.CtlTree, 0, 1)
        Me.CtlTableLayoutPanel.Controls.Add(Me.CCheckedCount, 0, 2)
        Me.CtlTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.CtlTableLayoutPanel.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlTableLayoutPanel.Name = "CtlTableLayoutPanel"
        Me.CtlTableLayoutPanel.RowCount = 3
        Me.CtlTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CtlTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.CtlTableLayoutPanel.Size = New System.Drawing.Size(112, 122)
        Me.CtlTableLayoutPanel.TabIndex = 0
        '
        'CtlDescription
        '
        Me.CtlDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlDescription.AutoSize = True
        Me.CtlDescription.Location = New System.Drawing.Point(2, 0)
        Me.CtlDescription.Margin = New System.Windows.Forms.Padding(2, 0, 2, 10)
        Me.CtlDescription.Name = "CtlDescription"
        Me.CtlDescription.Size = New System.Drawing.Size(109, 13)
        Me.CtlDescription.TabIndex = 0
        Me.CtlDescription.UseMnemonic = False
        '
        'CtlTree
        '
        Me.CtlTree.CheckBoxes = True
        Me.CtlTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlTree.Location = New System.Drawing.Point(2, 25)
        Me.CtlTree.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlTree.Name = "CtlTree"
        Me.CtlTree.Size = New System.Drawing.Size(109, 75)
        Me.CtlTree.TabIndex = 1
        '
        'CCheckedCount
        '
        Me.CCheckedCount.AutoSize = True
        Me.CCheckedCount.Location = New System.Drawing.Point(3, 102)
        Me.CCheckedCount.Name = "CCheckedCount"
        Me.CCheckedCount.Size = New System.Drawing.Size(85, 13)
        Me.CCheckedCount.TabIndex = 2
        Me.CCheckedCount.Text = "CCheckedCount"
        '
        'CheckableStringTreeWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CtlTableLayoutPanel)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "CheckableStringTreeWizardStepControl"
        Me.Size = New System.Drawing.Size(112, 122)
        Me.CtlTableLayoutPanel.ResumeLayout(False)
        Me.CtlTableLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CtlDescription As System.Windows.Forms.Label
    Friend WithEvents CtlTree As System.Windows.Forms.TreeView
    Friend WithEvents CCheckedCount As System.Windows.Forms.Label

End Class
