<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BitmapAttachmentPreviewWindow
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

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
        Me.CPictureBox = New System.Windows.Forms.PictureBox()
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CPictureBox
        '
        Me.CPictureBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CPictureBox.Location = New System.Drawing.Point(0, 0)
        Me.CPictureBox.Name = "CPictureBox"
        Me.CPictureBox.Size = New System.Drawing.Size(282, 257)
        Me.CPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.CPictureBox.TabIndex = 0
        Me.CPictureBox.TabStop = False
        '
        'BitmapAttachmentPreviewWindow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(282, 257)
        Me.Controls.Add(Me.CPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.MinimizeBox = False
        Me.Name = "BitmapAttachmentPreviewWindow"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Bild"
        CType(Me.CPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CPictureBox As System.Windows.Forms.PictureBox
End Class
