<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BitmapAttachmentControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
                Me.EnsurePreviewIsClosed(False)
                If Not (Me.myValue Is Nothing) Then
                    Me.myValue.Dispose()
                    Me.myValue = Nothing
                End If
                Me.mySerializedValue = Nothing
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
        Me.components = New System.ComponentModel.Container
        Me.CPictureBox = New System.Windows.Forms.PictureBox
        Me.COpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.CToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CRotateLeft = New System.Windows.Forms.Button
        Me.CRotateRight = New System.Windows.Forms.Button
        Me.CSave = New System.Windows.Forms.Button
        Me.COpen = New System.Windows.Forms.Button
        Me.CCopy = New System.Windows.Forms.Button
        Me.CClear = New System.Windows.Forms.Button
        Me.CPreview = New System.Windows.Forms.Button
        Me.CLaunch = New System.Windows.Forms.Button
        Me.COpenExplorer = New System.Windows.Forms.Button
        Me.CEdit = New System.Windows.Forms.Button
        Me.CPaste = New System.Windows.Forms.Button
        Me.CPasteScreenshot = New System.Windows.Forms.Button
        Me.CContentDate = New System.Windows.Forms.Label
        Me.CContentType = New System.Windows.Forms.Label
        Me.CInstructions = New System.Windows.Forms.Label
        Me.CSaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.CTablePanel = New System.Windows.Forms.TableLayoutPanel
        Me.CButtonPanel = New System.Windows.Forms.FlowLayoutPanel
        Me.ButtonPanel1 = New System.Windows.Forms.FlowLayoutPanel
        Me.ButtonPanel2 = New System.Windows.Forms.FlowLayoutPanel
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CTablePanel.SuspendLayout()
        Me.CButtonPanel.SuspendLayout()
        Me.ButtonPanel1.SuspendLayout()
        Me.ButtonPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'CPictureBox
        '
        Me.CPictureBox.Location = New System.Drawing.Point(2, 2)
        Me.CPictureBox.Margin = New System.Windows.Forms.Padding(2)
        Me.CPictureBox.Name = "CPictureBox"
        Me.CPictureBox.Size = New System.Drawing.Size(129, 140)
        Me.CPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.CPictureBox.TabIndex = 1
        Me.CPictureBox.TabStop = False
        '
        'COpenFileDialog
        '
        Me.COpenFileDialog.Title = "Datei importieren"
        '
        'CRotateLeft
        '
        Me.CRotateLeft.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CRotateLeft.Font = New System.Drawing.Font("Wingdings 3", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CRotateLeft.Location = New System.Drawing.Point(86, 2)
        Me.CRotateLeft.Margin = New System.Windows.Forms.Padding(2)
        Me.CRotateLeft.Name = "CRotateLeft"
        Me.CRotateLeft.Size = New System.Drawing.Size(24, 26)
        Me.CRotateLeft.TabIndex = 9
        Me.CRotateLeft.Text = "Q"
        Me.CToolTip.SetToolTip(Me.CRotateLeft, "Um 90° nach links drehen")
        Me.CRotateLeft.UseVisualStyleBackColor = True
        '
        'CRotateRight
        '
        Me.CRotateRight.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CRotateRight.Font = New System.Drawing.Font("Wingdings 3", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CRotateRight.Location = New System.Drawing.Point(114, 2)
        Me.CRotateRight.Margin = New System.Windows.Forms.Padding(2)
        Me.CRotateRight.Name = "CRotateRight"
        Me.CRotateRight.Size = New System.Drawing.Size(24, 26)
        Me.CRotateRight.TabIndex = 10
        Me.CRotateRight.Text = "P"
        Me.CToolTip.SetToolTip(Me.CRotateRight, "Um 90° nach rechts drehen")
        Me.CRotateRight.UseVisualStyleBackColor = True
        '
        'CSave
        '
        Me.CSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CSave.Font = New System.Drawing.Font("Wingdings", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CSave.Location = New System.Drawing.Point(30, 2)
        Me.CSave.Margin = New System.Windows.Forms.Padding(2)
        Me.CSave.Name = "CSave"
        Me.CSave.Size = New System.Drawing.Size(24, 26)
        Me.CSave.TabIndex = 1
        Me.CSave.Text = "<"
        Me.CToolTip.SetToolTip(Me.CSave, "In Datei speichern")
        Me.CSave.UseVisualStyleBackColor = True
        '
        'COpen
        '
        Me.COpen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.COpen.Font = New System.Drawing.Font("Wingdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.COpen.Location = New System.Drawing.Point(2, 2)
        Me.COpen.Margin = New System.Windows.Forms.Padding(2)
        Me.COpen.Name = "COpen"
        Me.COpen.Size = New System.Drawing.Size(24, 26)
        Me.COpen.TabIndex = 0
        Me.COpen.Text = ChrW(&HF0CA)
        Me.CToolTip.SetToolTip(Me.COpen, "Einzelnes Bild importieren bzw. ersetzen")
        Me.COpen.UseVisualStyleBackColor = True
        '
        'CCopy
        '
        Me.CCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CCopy.Font = New System.Drawing.Font("Webdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.CCopy.Location = New System.Drawing.Point(2, 2)
        Me.CCopy.Margin = New System.Windows.Forms.Padding(2)
        Me.CCopy.Name = "CCopy"
        Me.CCopy.Size = New System.Drawing.Size(24, 26)
        Me.CCopy.TabIndex = 6
        Me.CCopy.Text = ChrW(&HF0A5)
        Me.CToolTip.SetToolTip(Me.CCopy, "Kopieren")
        Me.CCopy.UseVisualStyleBackColor = True
        '
        'CClear
        '
        Me.CClear.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CClear.Font = New System.Drawing.Font("Symbol", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.CClear.Location = New System.Drawing.Point(142, 2)
        Me.CClear.Margin = New System.Windows.Forms.Padding(2)
        Me.CClear.Name = "CClear"
        Me.CClear.Size = New System.Drawing.Size(24, 26)
        Me.CClear.TabIndex = 11
        Me.CClear.Text = "Æ"
        Me.CToolTip.SetToolTip(Me.CClear, "Leeren")
        Me.CClear.UseVisualStyleBackColor = True
        '
        'CPreview
        '
        Me.CPreview.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CPreview.Font = New System.Drawing.Font("Webdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.CPreview.Location = New System.Drawing.Point(114, 2)
        Me.CPreview.Margin = New System.Windows.Forms.Padding(2)
        Me.CPreview.Name = "CPreview"
        Me.CPreview.Size = New System.Drawing.Size(24, 26)
        Me.CPreview.TabIndex = 4
        Me.CPreview.Text = ChrW(&HF031)
        Me.CToolTip.SetToolTip(Me.CPreview, "Bild in voller Größe anzeigen")
        Me.CPreview.UseVisualStyleBackColor = True
        '
        'CLaunch
        '
        Me.CLaunch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CLaunch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CLaunch.Location = New System.Drawing.Point(58, 2)
        Me.CLaunch.Margin = New System.Windows.Forms.Padding(2)
        Me.CLaunch.Name = "CLaunch"
        Me.CLaunch.Size = New System.Drawing.Size(24, 26)
        Me.CLaunch.TabIndex = 2
        Me.CLaunch.Text = "..."
        Me.CToolTip.SetToolTip(Me.CLaunch, "Datei temporär speichern und mit dem zugeordneten Programm öffnen")
        Me.CLaunch.UseVisualStyleBackColor = True
        '
        'COpenExplorer
        '
        Me.COpenExplorer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.COpenExplorer.Font = New System.Drawing.Font("Wingdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.COpenExplorer.Location = New System.Drawing.Point(142, 2)
        Me.COpenExplorer.Margin = New System.Windows.Forms.Padding(2)
        Me.COpenExplorer.Name = "COpenExplorer"
        Me.COpenExplorer.Size = New System.Drawing.Size(24, 26)
        Me.COpenExplorer.TabIndex = 5
        Me.COpenExplorer.Text = ChrW(&HF0FF)
        Me.CToolTip.SetToolTip(Me.COpenExplorer, """Eigene Dateien"" öffnen")
        Me.COpenExplorer.UseVisualStyleBackColor = True
        '
        'CEdit
        '
        Me.CEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CEdit.Font = New System.Drawing.Font("Wingdings 2", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CEdit.Location = New System.Drawing.Point(86, 2)
        Me.CEdit.Margin = New System.Windows.Forms.Padding(2)
        Me.CEdit.Name = "CEdit"
        Me.CEdit.Size = New System.Drawing.Size(24, 26)
        Me.CEdit.TabIndex = 3
        Me.CEdit.Text = "!"
        Me.CToolTip.SetToolTip(Me.CEdit, "Datei zum Bearbeiten und wieder Speichern temporär speichern und mit dem zugeord" & _
                "neten Programm öffnen")
        Me.CEdit.UseVisualStyleBackColor = True
        '
        'CPaste
        '
        Me.CPaste.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CPaste.Font = New System.Drawing.Font("Webdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.CPaste.Location = New System.Drawing.Point(30, 2)
        Me.CPaste.Margin = New System.Windows.Forms.Padding(2)
        Me.CPaste.Name = "CPaste"
        Me.CPaste.Size = New System.Drawing.Size(24, 26)
        Me.CPaste.TabIndex = 7
        Me.CPaste.Text = ChrW(&HF0A4)
        Me.CToolTip.SetToolTip(Me.CPaste, "Einfügen (mit Strg als transparentes Bild auf weißem Hintergrund, mit Shift ohne" & _
                " weißen Rand)")
        Me.CPaste.UseVisualStyleBackColor = True
        '
        'CPasteScreenshot
        '
        Me.CPasteScreenshot.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CPasteScreenshot.Font = New System.Drawing.Font("Webdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.CPasteScreenshot.Location = New System.Drawing.Point(58, 2)
        Me.CPasteScreenshot.Margin = New System.Windows.Forms.Padding(2)
        Me.CPasteScreenshot.Name = "CPasteScreenshot"
        Me.CPasteScreenshot.Size = New System.Drawing.Size(24, 26)
        Me.CPasteScreenshot.TabIndex = 8
        Me.CPasteScreenshot.Text = ChrW(&HF0BE)
        Me.CToolTip.SetToolTip(Me.CPasteScreenshot, "Bildschirmfoto einfügen")
        Me.CPasteScreenshot.UseVisualStyleBackColor = True
        '
        'CContentDate
        '
        Me.CContentDate.AutoSize = True
        Me.CContentDate.Location = New System.Drawing.Point(2, 115)
        Me.CContentDate.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CContentDate.Name = "CContentDate"
        Me.CContentDate.Size = New System.Drawing.Size(41, 13)
        Me.CContentDate.TabIndex = 13
        Me.CContentDate.Text = "(Stand)"
        Me.CContentDate.Visible = False
        '
        'CContentType
        '
        Me.CContentType.AutoSize = True
        Me.CContentType.Location = New System.Drawing.Point(2, 128)
        Me.CContentType.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CContentType.Name = "CContentType"
        Me.CContentType.Size = New System.Drawing.Size(58, 13)
        Me.CContentType.TabIndex = 14
        Me.CContentType.Text = "(Inhaltstyp)"
        Me.CContentType.Visible = False
        '
        'CInstructions
        '
        Me.CInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CInstructions.Location = New System.Drawing.Point(2, 62)
        Me.CInstructions.Margin = New System.Windows.Forms.Padding(2, 2, 2, 0)
        Me.CInstructions.Name = "CInstructions"
        Me.CInstructions.Size = New System.Drawing.Size(164, 53)
        Me.CInstructions.TabIndex = 12
        '
        'CSaveFileDialog
        '
        Me.CSaveFileDialog.Title = "Anlage speichern"
        '
        'CTablePanel
        '
        Me.CTablePanel.AutoSize = True
        Me.CTablePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CTablePanel.ColumnCount = 2
        Me.CTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CTablePanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.CTablePanel.Controls.Add(Me.CPictureBox, 0, 0)
        Me.CTablePanel.Controls.Add(Me.CButtonPanel, 1, 0)
        Me.CTablePanel.Location = New System.Drawing.Point(3, 3)
        Me.CTablePanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CTablePanel.Name = "CTablePanel"
        Me.CTablePanel.RowCount = 1
        Me.CTablePanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.CTablePanel.Size = New System.Drawing.Size(307, 147)
        Me.CTablePanel.TabIndex = 15
        '
        'CButtonPanel
        '
        Me.CButtonPanel.AutoSize = True
        Me.CButtonPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CButtonPanel.Controls.Add(Me.ButtonPanel1)
        Me.CButtonPanel.Controls.Add(Me.ButtonPanel2)
        Me.CButtonPanel.Controls.Add(Me.CInstructions)
        Me.CButtonPanel.Controls.Add(Me.CContentDate)
        Me.CButtonPanel.Controls.Add(Me.CContentType)
        Me.CButtonPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.CButtonPanel.Location = New System.Drawing.Point(136, 3)
        Me.CButtonPanel.Name = "CButtonPanel"
        Me.CButtonPanel.Size = New System.Drawing.Size(168, 141)
        Me.CButtonPanel.TabIndex = 2
        '
        'ButtonPanel1
        '
        Me.ButtonPanel1.AutoSize = True
        Me.ButtonPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ButtonPanel1.Controls.Add(Me.COpen)
        Me.ButtonPanel1.Controls.Add(Me.CSave)
        Me.ButtonPanel1.Controls.Add(Me.CLaunch)
        Me.ButtonPanel1.Controls.Add(Me.CEdit)
        Me.ButtonPanel1.Controls.Add(Me.CPreview)
        Me.ButtonPanel1.Controls.Add(Me.COpenExplorer)
        Me.ButtonPanel1.Location = New System.Drawing.Point(0, 0)
        Me.ButtonPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonPanel1.Name = "ButtonPanel1"
        Me.ButtonPanel1.Size = New System.Drawing.Size(168, 30)
        Me.ButtonPanel1.TabIndex = 15
        '
        'ButtonPanel2
        '
        Me.ButtonPanel2.AutoSize = True
        Me.ButtonPanel2.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ButtonPanel2.Controls.Add(Me.CCopy)
        Me.ButtonPanel2.Controls.Add(Me.CPaste)
        Me.ButtonPanel2.Controls.Add(Me.CPasteScreenshot)
        Me.ButtonPanel2.Controls.Add(Me.CRotateLeft)
        Me.ButtonPanel2.Controls.Add(Me.CRotateRight)
        Me.ButtonPanel2.Controls.Add(Me.CClear)
        Me.ButtonPanel2.Location = New System.Drawing.Point(0, 30)
        Me.ButtonPanel2.Margin = New System.Windows.Forms.Padding(0)
        Me.ButtonPanel2.Name = "ButtonPanel2"
        Me.ButtonPanel2.Size = New System.Drawing.Size(168, 30)
        Me.ButtonPanel2.TabIndex = 16
        '
        'BitmapAttachmentControl
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.CTablePanel)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "BitmapAttachmentControl"
        Me.Size = New System.Drawing.Size(310, 150)
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CTablePanel.ResumeLayout(False)
        Me.CTablePanel.PerformLayout()
        Me.CButtonPanel.ResumeLayout(False)
        Me.CButtonPanel.PerformLayout()
        Me.ButtonPanel1.ResumeLayout(False)
        Me.ButtonPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CPictureBox As System.Windows.Forms.PictureBox

    Friend WithEvents COpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CToolTip As System.Windows.Forms.ToolTip

    Friend WithEvents COpen As System.Windows.Forms.Button

    Friend WithEvents CContentDate As System.Windows.Forms.Label

    Friend WithEvents CContentType As System.Windows.Forms.Label

    Friend WithEvents CClear As System.Windows.Forms.Button

    Friend WithEvents CInstructions As System.Windows.Forms.Label
    Friend WithEvents CRotateLeft As System.Windows.Forms.Button
    Friend WithEvents CRotateRight As System.Windows.Forms.Button
    Friend WithEvents CSave As System.Windows.Forms.Button
    Friend WithEvents CSaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents CCopy As System.Windows.Forms.Button
    Friend WithEvents CPreview As System.Windows.Forms.Button
    Friend WithEvents CLaunch As System.Windows.Forms.Button
    Friend WithEvents COpenExplorer As System.Windows.Forms.Button
    Friend WithEvents CEdit As System.Windows.Forms.Button
    Friend WithEvents CPaste As System.Windows.Forms.Button
    Friend WithEvents CPasteScreenshot As System.Windows.Forms.Button
    Friend WithEvents CTablePanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CButtonPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ButtonPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents ButtonPanel2 As System.Windows.Forms.FlowLayoutPanel
End Class
