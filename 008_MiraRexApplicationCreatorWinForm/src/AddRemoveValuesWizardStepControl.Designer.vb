<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AddRemoveValuesWizardStepControl
    Inherits MiraRex.ApplicationCreator.WinForms.WizardStepControlWithShortcutGeneratorBase

    'UserControl overrides Dispose to clean up the component list.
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
        Me.CtlList = New System.Windows.Forms.ListBox()
        Me.CtlListBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.CtlEntryFieldPanel = New System.Windows.Forms.Panel()
        Me.CtlAdd = New System.Windows.Forms.Button()
        Me.CtlRemove = New System.Windows.Forms.Button()
        Me.CtlErrorMessage = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.CtlListBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtlList
        '
        Me.CtlList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.SetColumnSpan(Me.CtlList, 3)
        Me.CtlList.DataSource = Me.CtlListBindingSource
        Me.CtlList.FormattingEnabled = True
        Me.CtlList.IntegralHeight = False
        Me.CtlList.Location = New System.Drawing.Point(2, 51)
        Me.CtlList.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlList.Name = "CtlList"
        Me.CtlList.Size = New System.Drawing.Size(336, 209)
        Me.CtlList.TabIndex = 3
        '
        'CtlEntryFieldPanel
        '
        Me.CtlEntryFieldPanel.AutoSize = True
        Me.CtlEntryFieldPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlEntryFieldPanel.Location = New System.Drawing.Point(2, 2)
        Me.CtlEntryFieldPanel.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlEntryFieldPanel.Name = "CtlEntryFieldPanel"
        Me.CtlEntryFieldPanel.Size = New System.Drawing.Size(178, 26)
        Me.CtlEntryFieldPanel.TabIndex = 0
        '
        'CtlAdd
        '
        Me.CtlAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlAdd.Enabled = False
        Me.CtlAdd.Location = New System.Drawing.Point(184, 2)
        Me.CtlAdd.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlAdd.Name = "CtlAdd"
        Me.CtlAdd.Size = New System.Drawing.Size(75, 26)
        Me.CtlAdd.TabIndex = 1
        Me.CtlAdd.Text = "Hinzufügen"
        Me.CtlAdd.UseVisualStyleBackColor = True
        '
        'CtlRemove
        '
        Me.CtlRemove.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtlRemove.Enabled = False
        Me.CtlRemove.Location = New System.Drawing.Point(263, 2)
        Me.CtlRemove.Margin = New System.Windows.Forms.Padding(2)
        Me.CtlRemove.Name = "CtlRemove"
        Me.CtlRemove.Size = New System.Drawing.Size(75, 26)
        Me.CtlRemove.TabIndex = 2
        Me.CtlRemove.Text = "Entfernen"
        Me.CtlRemove.UseVisualStyleBackColor = True
        '
        'CtlErrorMessage
        '
        Me.CtlErrorMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.SetColumnSpan(Me.CtlErrorMessage, 3)
        Me.CtlErrorMessage.Location = New System.Drawing.Point(2, 30)
        Me.CtlErrorMessage.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CtlErrorMessage.Name = "CtlErrorMessage"
        Me.CtlErrorMessage.Size = New System.Drawing.Size(336, 19)
        Me.CtlErrorMessage.TabIndex = 4
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.CtlEntryFieldPanel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CtlAdd, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CtlRemove, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CtlErrorMessage, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CtlList, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(340, 262)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'AddRemoveValuesWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "AddRemoveValuesWizardStepControl"
        Me.Size = New System.Drawing.Size(340, 262)
        CType(Me.CtlListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CtlList As System.Windows.Forms.ListBox
    Friend WithEvents CtlEntryFieldPanel As System.Windows.Forms.Panel
    Friend WithEvents CtlAdd As System.Windows.Forms.Button
    Friend WithEvents CtlRemove As System.Windows.Forms.Button
    Friend WithEvents CtlListBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents CtlErrorMessage As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel

End Class
