<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TaskPaneLinkItemControlBase
    Inherits TaskPaneItemControlBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.CIcon = New System.Windows.Forms.PictureBox()
        Me.CToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.CIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CLinkLabel
        '
        Me.CLinkLabel.AutoSize = True
        Me.CLinkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.CLinkLabel.Location = New System.Drawing.Point(22, 0)
        Me.CLinkLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.CLinkLabel.Name = "CLinkLabel"
        Me.CLinkLabel.Padding = New System.Windows.Forms.Padding(2)
        Me.CLinkLabel.Size = New System.Drawing.Size(82, 21)
        Me.CLinkLabel.TabIndex = 0
        Me.CLinkLabel.TabStop = True
        Me.CLinkLabel.Text = "CLinkLabel"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AutoSize = True
        Me.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.CLinkLabel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CIcon, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(104, 22)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'CIcon
        '
        Me.CIcon.Location = New System.Drawing.Point(3, 3)
        Me.CIcon.Name = "CIcon"
        Me.CIcon.Size = New System.Drawing.Size(16, 16)
        Me.CIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.CIcon.TabIndex = 1
        Me.CIcon.TabStop = False
        '
        'TaskPaneLinkItemControlBase
        '
        Me.AutoSize = True
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "TaskPaneLinkItemControlBase"
        Me.Size = New System.Drawing.Size(107, 25)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        CType(Me.CIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CIcon As System.Windows.Forms.PictureBox
    Friend WithEvents CToolTip As System.Windows.Forms.ToolTip

End Class
