Partial Public Class DataEncryptedTextBoxVerificationDialog
    Inherits System.Windows.Forms.Form

    'Dispose overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If (Not (components) Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected WithEvents CNewPasswordLabel As System.Windows.Forms.Label
    Protected WithEvents CNewPassword As System.Windows.Forms.TextBox
  Protected WithEvents COldPasswordLabel As System.Windows.Forms.Label
  Protected WithEvents COldPassword As System.Windows.Forms.TextBox
  Protected WithEvents COK As System.Windows.Forms.Button
  Protected WithEvents CCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    Me.CNewPasswordLabel = New System.Windows.Forms.Label
    Me.CNewPassword = New System.Windows.Forms.TextBox
    Me.COldPasswordLabel = New System.Windows.Forms.Label
    Me.COldPassword = New System.Windows.Forms.TextBox
    Me.COK = New System.Windows.Forms.Button
    Me.CCancel = New System.Windows.Forms.Button
    Me.SuspendLayout()
    '
    'CNewPasswordLabel
    '
    Me.CNewPasswordLabel.Location = New System.Drawing.Point(16, 16)
    Me.CNewPasswordLabel.Name = "CNewPasswordLabel"
    Me.CNewPasswordLabel.Size = New System.Drawing.Size(312, 23)
    Me.CNewPasswordLabel.TabIndex = 0
    Me.CNewPasswordLabel.Text = "Bitte &bestätigen Sie das eingegebene Kennwort:"
    '
    'CNewPassword
    '
    Me.CNewPassword.Location = New System.Drawing.Point(336, 16)
    Me.CNewPassword.Name = "CNewPassword"
    Me.CNewPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.CNewPassword.Size = New System.Drawing.Size(144, 22)
    Me.CNewPassword.TabIndex = 1
    '
    'COldPasswordLabel
    '
    Me.COldPasswordLabel.Location = New System.Drawing.Point(16, 64)
    Me.COldPasswordLabel.Name = "COldPasswordLabel"
    Me.COldPasswordLabel.Size = New System.Drawing.Size(312, 40)
    Me.COldPasswordLabel.TabIndex = 2
    Me.COldPasswordLabel.Text = "Bitte geben Sie zur &Kontrolle Ihr aktuelles Windows-Kennwort an:"
    Me.COldPasswordLabel.Visible = False
    '
    'COldPassword
    '
    Me.COldPassword.Location = New System.Drawing.Point(336, 64)
    Me.COldPassword.Name = "COldPassword"
    Me.COldPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
    Me.COldPassword.Size = New System.Drawing.Size(144, 22)
    Me.COldPassword.TabIndex = 3
    Me.COldPassword.Visible = False
    '
    'COK
    '
    Me.COK.Location = New System.Drawing.Point(504, 16)
    Me.COK.Name = "COK"
    Me.COK.Size = New System.Drawing.Size(96, 32)
    Me.COK.TabIndex = 4
    Me.COK.Text = "OK"
    '
    'CCancel
    '
    Me.CCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.CCancel.Location = New System.Drawing.Point(504, 64)
    Me.CCancel.Name = "CCancel"
    Me.CCancel.Size = New System.Drawing.Size(96, 32)
    Me.CCancel.TabIndex = 5
    Me.CCancel.Text = "Abbrechen"
    '
    'DataEncryptedTextBoxVerificationDialog
    '
    Me.AcceptButton = Me.COK
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.CancelButton = Me.CCancel
    Me.ClientSize = New System.Drawing.Size(618, 114)
    Me.ControlBox = False
    Me.Controls.Add(Me.CCancel)
    Me.Controls.Add(Me.COK)
    Me.Controls.Add(Me.COldPassword)
    Me.Controls.Add(Me.CNewPassword)
    Me.Controls.Add(Me.COldPasswordLabel)
    Me.Controls.Add(Me.CNewPasswordLabel)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "DataEncryptedTextBoxVerificationDialog"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Kennwort bestätigen"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
