<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReferenceBox
    Inherits System.Windows.Forms.UserControl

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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.cBrowse = New System.Windows.Forms.Button()
        Me.cToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cSearch = New System.Windows.Forms.Button()
        Me.cClear = New System.Windows.Forms.Button()
        Me.cPanel = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cBrowse
        '
        Me.cBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cBrowse.Location = New System.Drawing.Point(216, 0)
        Me.cBrowse.Margin = New System.Windows.Forms.Padding(0)
        Me.cBrowse.Name = "cBrowse"
        Me.cBrowse.Size = New System.Drawing.Size(24, 23)
        Me.cBrowse.TabIndex = 3
        Me.cBrowse.TabStop = False
        Me.cBrowse.Text = "..."
        Me.cToolTip.SetToolTip(Me.cBrowse, "Anzeigen")
        '
        'cToolTip
        '
        Me.cToolTip.AutoPopDelay = 30000
        Me.cToolTip.InitialDelay = 500
        Me.cToolTip.ReshowDelay = 100
        '
        'cSearch
        '
        Me.cSearch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cSearch.Font = New System.Drawing.Font("Webdings", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cSearch.Location = New System.Drawing.Point(168, 0)
        Me.cSearch.Margin = New System.Windows.Forms.Padding(0)
        Me.cSearch.Name = "cSearch"
        Me.cSearch.Size = New System.Drawing.Size(24, 23)
        Me.cSearch.TabIndex = 1
        Me.cSearch.TabStop = False
        Me.cSearch.Text = "L"
        Me.cToolTip.SetToolTip(Me.cSearch, "Suchen")
        '
        'cClear
        '
        Me.cClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cClear.Font = New System.Drawing.Font("Symbol", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cClear.Location = New System.Drawing.Point(192, 0)
        Me.cClear.Margin = New System.Windows.Forms.Padding(0)
        Me.cClear.Name = "cClear"
        Me.cClear.Size = New System.Drawing.Size(24, 23)
        Me.cClear.TabIndex = 2
        Me.cClear.TabStop = False
        Me.cClear.Text = "Æ"
        Me.cToolTip.SetToolTip(Me.cClear, "Leeren")
        '
        'cPanel
        '
        Me.cPanel.AutoSize = True
        Me.cPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.cPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cPanel.Location = New System.Drawing.Point(0, 0)
        Me.cPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.cPanel.Name = "cPanel"
        Me.cPanel.Size = New System.Drawing.Size(168, 24)
        Me.cPanel.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cPanel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cSearch, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cClear, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cBrowse, 3, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(240, 24)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'ReferenceBox
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "ReferenceBox"
        Me.Size = New System.Drawing.Size(240, 24)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Protected WithEvents cToolTip As System.Windows.Forms.ToolTip
    Protected WithEvents cSearch As System.Windows.Forms.Button
    Protected WithEvents cPanel As System.Windows.Forms.Panel
    Protected WithEvents cBrowse As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Protected WithEvents cClear As System.Windows.Forms.Button
End Class
