Partial Class MemberListBox
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    Protected WithEvents cButtonBrowse As System.Windows.Forms.Button
    Protected WithEvents cListBox As System.Windows.Forms.ListBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Protected WithEvents cLabel As System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cLabel = New System.Windows.Forms.Label()
        Me.cListBox = New System.Windows.Forms.ListBox()
        Me.cButtonBrowse = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cLabel
        '
        Me.TableLayoutPanel1.SetColumnSpan(Me.cLabel, 2)
        Me.cLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cLabel.Location = New System.Drawing.Point(0, 0)
        Me.cLabel.Margin = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.cLabel.Name = "cLabel"
        Me.cLabel.Size = New System.Drawing.Size(128, 18)
        Me.cLabel.TabIndex = 0
        '
        'cListBox
        '
        Me.cListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cListBox.IntegralHeight = False
        Me.cListBox.ItemHeight = 16
        Me.cListBox.Location = New System.Drawing.Point(0, 21)
        Me.cListBox.Margin = New System.Windows.Forms.Padding(0)
        Me.cListBox.Name = "cListBox"
        Me.cListBox.Size = New System.Drawing.Size(104, 150)
        Me.cListBox.TabIndex = 1
        '
        'cButtonBrowse
        '
        Me.cButtonBrowse.Location = New System.Drawing.Point(104, 21)
        Me.cButtonBrowse.Margin = New System.Windows.Forms.Padding(0)
        Me.cButtonBrowse.Name = "cButtonBrowse"
        Me.cButtonBrowse.Size = New System.Drawing.Size(24, 23)
        Me.cButtonBrowse.TabIndex = 7
        Me.cButtonBrowse.TabStop = False
        Me.cButtonBrowse.Text = "..."
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.Controls.Add(Me.cLabel, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.cButtonBrowse, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.cListBox, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(128, 128)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'MemberListBox
        '
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Name = "MemberListBox"
        Me.Size = New System.Drawing.Size(128, 128)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
