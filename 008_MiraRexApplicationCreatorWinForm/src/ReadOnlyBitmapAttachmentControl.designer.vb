Option Explicit On
Option Strict On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReadOnlyBitmapAttachmentControl
  Inherits System.Windows.Forms.UserControl

  'UserControl overrides Dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso (components IsNot Nothing) Then
        components.Dispose()

        EnsurePreviewIsClosed(False)

        If myValue IsNot Nothing Then
          myValue.Dispose()
          myValue = Nothing
        End If

        mySerializedValue = Nothing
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
    Me.CSave = New System.Windows.Forms.Button
    Me.CCopy = New System.Windows.Forms.Button
    Me.CPreview = New System.Windows.Forms.Button
    Me.CLaunch = New System.Windows.Forms.Button
    Me.CContentDate = New System.Windows.Forms.Label
    Me.CContentType = New System.Windows.Forms.Label
    Me.CSaveFileDialog = New System.Windows.Forms.SaveFileDialog
    CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'CPictureBox
    '
    Me.CPictureBox.Location = New System.Drawing.Point(3, 3)
    Me.CPictureBox.Name = "CPictureBox"
    Me.CPictureBox.Size = New System.Drawing.Size(96, 96)
    Me.CPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
    Me.CPictureBox.TabIndex = 1
    Me.CPictureBox.TabStop = False
    '
    'COpenFileDialog
    '
    Me.COpenFileDialog.Title = "Datei importieren"
    '
    'CSave
    '
    Me.CSave.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.CSave.Font = New System.Drawing.Font("Wingdings", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.CSave.Location = New System.Drawing.Point(143, 3)
    Me.CSave.Name = "CSave"
    Me.CSave.Size = New System.Drawing.Size(32, 32)
    Me.CSave.TabIndex = 1
    Me.CSave.Text = "<"
    Me.CToolTip.SetToolTip(Me.CSave, "In Datei speichern")
    Me.CSave.UseVisualStyleBackColor = True
    '
    'CCopy
    '
    Me.CCopy.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.CCopy.Font = New System.Drawing.Font("Webdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
    Me.CCopy.Location = New System.Drawing.Point(105, 3)
    Me.CCopy.Name = "CCopy"
    Me.CCopy.Size = New System.Drawing.Size(32, 32)
    Me.CCopy.TabIndex = 6
    Me.CCopy.Text = ChrW(&HF0A5)
    Me.CToolTip.SetToolTip(Me.CCopy, "Kopieren")
    Me.CCopy.UseVisualStyleBackColor = True
    '
    'CPreview
    '
    Me.CPreview.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.CPreview.Font = New System.Drawing.Font("Webdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
    Me.CPreview.Location = New System.Drawing.Point(219, 3)
    Me.CPreview.Name = "CPreview"
    Me.CPreview.Size = New System.Drawing.Size(32, 32)
    Me.CPreview.TabIndex = 4
    Me.CPreview.Text = ChrW(&HF031)
    Me.CToolTip.SetToolTip(Me.CPreview, "Bild in voller Größe anzeigen")
    Me.CPreview.UseVisualStyleBackColor = True
    '
    'CLaunch
    '
    Me.CLaunch.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.CLaunch.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.CLaunch.Location = New System.Drawing.Point(181, 3)
    Me.CLaunch.Name = "CLaunch"
    Me.CLaunch.Size = New System.Drawing.Size(32, 32)
    Me.CLaunch.TabIndex = 2
    Me.CLaunch.Text = "..."
    Me.CToolTip.SetToolTip(Me.CLaunch, "Datei temporär speichern und mit dem zugeordneten Programm öffnen")
    Me.CLaunch.UseVisualStyleBackColor = True
    '
    'CContentDate
    '
    Me.CContentDate.AutoSize = True
    Me.CContentDate.Location = New System.Drawing.Point(105, 65)
    Me.CContentDate.Name = "CContentDate"
    Me.CContentDate.Size = New System.Drawing.Size(55, 17)
    Me.CContentDate.TabIndex = 13
    Me.CContentDate.Text = "(Stand)"
    Me.CContentDate.Visible = False
    '
    'CContentType
    '
    Me.CContentType.AutoSize = True
    Me.CContentType.Location = New System.Drawing.Point(105, 82)
    Me.CContentType.Name = "CContentType"
    Me.CContentType.Size = New System.Drawing.Size(78, 17)
    Me.CContentType.TabIndex = 14
    Me.CContentType.Text = "(Inhaltstyp)"
    Me.CContentType.Visible = False
    '
    'CSaveFileDialog
    '
    Me.CSaveFileDialog.Title = "Anlage speichern"
    '
    'ReadOnlyBitmapAttachmentControl
    '
    Me.AllowDrop = True
    Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.Controls.Add(Me.CLaunch)
    Me.Controls.Add(Me.CPreview)
    Me.Controls.Add(Me.CCopy)
    Me.Controls.Add(Me.CSave)
    Me.Controls.Add(Me.CContentType)
    Me.Controls.Add(Me.CContentDate)
    Me.Controls.Add(Me.CPictureBox)
    Me.Name = "ReadOnlyBitmapAttachmentControl"
    Me.Size = New System.Drawing.Size(256, 103)
    CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents CPictureBox As System.Windows.Forms.PictureBox
  Friend WithEvents COpenFileDialog As System.Windows.Forms.OpenFileDialog
  Friend WithEvents CToolTip As System.Windows.Forms.ToolTip
  Friend WithEvents CContentDate As System.Windows.Forms.Label
  Friend WithEvents CContentType As System.Windows.Forms.Label
  Friend WithEvents CSave As System.Windows.Forms.Button
  Friend WithEvents CSaveFileDialog As System.Windows.Forms.SaveFileDialog
  Friend WithEvents CCopy As System.Windows.Forms.Button
  Friend WithEvents CPreview As System.Windows.Forms.Button
  Friend WithEvents CLaunch As System.Windows.Forms.Button

End Class
