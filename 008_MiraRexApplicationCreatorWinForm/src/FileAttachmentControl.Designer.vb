<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileAttachmentControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.COpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.CToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CSave = New System.Windows.Forms.Button
        Me.COpen = New System.Windows.Forms.Button
        Me.CClear = New System.Windows.Forms.Button
        Me.CLaunch = New System.Windows.Forms.Button
        Me.COpenExplorer = New System.Windows.Forms.Button
        Me.CContentDate = New System.Windows.Forms.Label
        Me.CContentType = New System.Windows.Forms.Label
        Me.CInstructions = New System.Windows.Forms.Label
        Me.CSaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.CPictureBox = New System.Windows.Forms.PictureBox
        Me.CFileName = New System.Windows.Forms.Label
        Me.CEdit = New System.Windows.Forms.Button
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'COpenFileDialog
        '
        Me.COpenFileDialog.Title = "Datei importieren"
        '
        'CSave
        '
        Me.CSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CSave.Font = New System.Drawing.Font("Wingdings", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CSave.Location = New System.Drawing.Point(119, 3)
        Me.CSave.Name = "CSave"
        Me.CSave.Size = New System.Drawing.Size(32, 32)
        Me.CSave.TabIndex = 1
        Me.CSave.Text = "<"
        Me.CToolTip.SetToolTip(Me.CSave, "In Datei speichern")
        Me.CSave.UseVisualStyleBackColor = True
        '
        'COpen
        '
        Me.COpen.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.COpen.Font = New System.Drawing.Font("Wingdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.COpen.Location = New System.Drawing.Point(81, 3)
        Me.COpen.Name = "COpen"
        Me.COpen.Size = New System.Drawing.Size(32, 32)
        Me.COpen.TabIndex = 0
        Me.COpen.Text = ChrW(&HF0CA)
        Me.CToolTip.SetToolTip(Me.COpen, "Einzelne Datei importieren bzw. ersetzen")
        Me.COpen.UseVisualStyleBackColor = True
        '
        'CClear
        '
        Me.CClear.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CClear.Font = New System.Drawing.Font("Symbol", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.CClear.Location = New System.Drawing.Point(233, 3)
        Me.CClear.Name = "CClear"
        Me.CClear.Size = New System.Drawing.Size(32, 32)
        Me.CClear.TabIndex = 4
        Me.CClear.Text = "Æ"
        Me.CToolTip.SetToolTip(Me.CClear, "Leeren")
        Me.CClear.UseVisualStyleBackColor = True
        '
        'CLaunch
        '
        Me.CLaunch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CLaunch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CLaunch.Location = New System.Drawing.Point(157, 3)
        Me.CLaunch.Name = "CLaunch"
        Me.CLaunch.Size = New System.Drawing.Size(32, 32)
        Me.CLaunch.TabIndex = 2
        Me.CLaunch.Text = "..."
        Me.CToolTip.SetToolTip(Me.CLaunch, "Datei temporär speichern und mit dem zugeordneten Programm öffnen")
        Me.CLaunch.UseVisualStyleBackColor = True
        '
        'COpenExplorer
        '
        Me.COpenExplorer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.COpenExplorer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.COpenExplorer.Font = New System.Drawing.Font("Wingdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.COpenExplorer.Location = New System.Drawing.Point(390, 3)
        Me.COpenExplorer.Name = "COpenExplorer"
        Me.COpenExplorer.Size = New System.Drawing.Size(32, 32)
        Me.COpenExplorer.TabIndex = 5
        Me.COpenExplorer.Text = ChrW(&HF0FF)
        Me.CToolTip.SetToolTip(Me.COpenExplorer, """Eigene Dateien"" öffnen")
        Me.COpenExplorer.UseVisualStyleBackColor = True
        '
        'CContentDate
        '
        Me.CContentDate.AutoSize = True
        Me.CContentDate.Location = New System.Drawing.Point(3, 112)
        Me.CContentDate.Name = "CContentDate"
        Me.CContentDate.Size = New System.Drawing.Size(55, 17)
        Me.CContentDate.TabIndex = 9
        Me.CContentDate.Text = "(Stand)"
        Me.CContentDate.Visible = False
        '
        'CContentType
        '
        Me.CContentType.AutoSize = True
        Me.CContentType.Location = New System.Drawing.Point(3, 95)
        Me.CContentType.Name = "CContentType"
        Me.CContentType.Size = New System.Drawing.Size(78, 17)
        Me.CContentType.TabIndex = 8
        Me.CContentType.Text = "(Inhaltstyp)"
        Me.CContentType.Visible = False
        '
        'CInstructions
        '
        Me.CInstructions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CInstructions.Location = New System.Drawing.Point(81, 38)
        Me.CInstructions.Name = "CInstructions"
        Me.CInstructions.Size = New System.Drawing.Size(341, 37)
        Me.CInstructions.TabIndex = 6
        Me.CInstructions.Text = "Importieren oder ziehen Sie aus dem Explorer auf diesen Bereich."
        '
        'CSaveFileDialog
        '
        Me.CSaveFileDialog.Title = "Anlage speichern"
        '
        'CPictureBox
        '
        Me.CPictureBox.BackColor = System.Drawing.SystemColors.Control
        Me.CPictureBox.Location = New System.Drawing.Point(3, 3)
        Me.CPictureBox.Name = "CPictureBox"
        Me.CPictureBox.Size = New System.Drawing.Size(72, 72)
        Me.CPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.CPictureBox.TabIndex = 8
        Me.CPictureBox.TabStop = False
        '
        'CFileName
        '
        Me.CFileName.AutoSize = True
        Me.CFileName.Location = New System.Drawing.Point(3, 78)
        Me.CFileName.Name = "CFileName"
        Me.CFileName.Size = New System.Drawing.Size(86, 17)
        Me.CFileName.TabIndex = 7
        Me.CFileName.Text = "(Dateiname)"
        Me.CFileName.Visible = False
        '
        'CEdit
        '
        Me.CEdit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CEdit.Font = New System.Drawing.Font("Wingdings 2", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CEdit.Location = New System.Drawing.Point(195, 3)
        Me.CEdit.Name = "CEdit"
        Me.CEdit.Size = New System.Drawing.Size(32, 32)
        Me.CEdit.TabIndex = 3
        Me.CEdit.Text = "!"
        Me.CToolTip.SetToolTip(Me.CEdit, "Datei zum Bearbeiten und wieder Speichern temporär speichern und mit dem zugeordn" & _
                "eten Programm öffnen")
        Me.CEdit.UseVisualStyleBackColor = True
        '
        'FileAttachmentControl
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.CEdit)
        Me.Controls.Add(Me.COpenExplorer)
        Me.Controls.Add(Me.CLaunch)
        Me.Controls.Add(Me.CFileName)
        Me.Controls.Add(Me.CPictureBox)
        Me.Controls.Add(Me.CSave)
        Me.Controls.Add(Me.CInstructions)
        Me.Controls.Add(Me.CContentType)
        Me.Controls.Add(Me.CContentDate)
        Me.Controls.Add(Me.COpen)
        Me.Controls.Add(Me.CClear)
        Me.Name = "FileAttachmentControl"
        Me.Size = New System.Drawing.Size(425, 135)
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    Friend WithEvents COpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents COpen As System.Windows.Forms.Button
    Friend WithEvents CContentDate As System.Windows.Forms.Label
    Friend WithEvents CContentType As System.Windows.Forms.Label
    Friend WithEvents CClear As System.Windows.Forms.Button
    Friend WithEvents CInstructions As System.Windows.Forms.Label
    Friend WithEvents CSave As System.Windows.Forms.Button
    Friend WithEvents CSaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents CPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents CFileName As System.Windows.Forms.Label
    Friend WithEvents CLaunch As System.Windows.Forms.Button
    Friend WithEvents COpenExplorer As System.Windows.Forms.Button
    Friend WithEvents CEdit As System.Windows.Forms.Button

End Class
