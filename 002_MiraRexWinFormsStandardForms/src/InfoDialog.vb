Option Explicit On
Option Strict On

''' <summary>
''' The Info box of an application: its icon, title and a text such as the version, with an OK
''' button.
''' </summary>
Public Class InfoDialog : Inherits VisualStyleForm

	Private ReadOnly cIcon As New PictureBox
	Private ReadOnly cTitle As New Label
	Private ReadOnly cText As New Label
	Private ReadOnly cButtonOk As New Button

	Public Sub New()
		Me.SuspendLayout()
		cIcon.Location = New Point(16, 16)
		cIcon.Size = New Size(32, 32)
		cIcon.SizeMode = PictureBoxSizeMode.StretchImage
		cTitle.Location = New Point(64, 16)
		cTitle.AutoSize = True
		cTitle.Font = New Font(Me.Font.FontFamily, Me.Font.Size * 1.5!, FontStyle.Bold)
		cText.Location = New Point(64, 48)
		cText.AutoSize = True
		cButtonOk.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
		cButtonOk.Size = New Size(88, 28)
		cButtonOk.Location = New Point(296, 104)
		cButtonOk.Text = "OK"
		cButtonOk.DialogResult = DialogResult.OK
		Me.AcceptButton = cButtonOk
		Me.CancelButton = cButtonOk
		Me.AutoSize = True
		Me.AutoSizeMode = AutoSizeMode.GrowOnly
		Me.ClientSize = New Size(400, 144)
		Me.Controls.AddRange(New Control() {cIcon, cTitle, cText, cButtonOk})
		Me.FormBorderStyle = FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = FormStartPosition.CenterParent
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub

	''' <summary>
	''' Shows the Info box modally for owner; title is its caption and heading.
	''' </summary>
	Public Shared Sub ShowInfoDialog(ByVal title As String, ByVal text As String, ByVal icon As Icon, ByVal owner As IWin32Window)
		Using dialog As New InfoDialog
			dialog.Text = title
			dialog.cTitle.Text = title
			dialog.cText.Text = text
			If icon IsNot Nothing Then dialog.cIcon.Image = icon.ToBitmap()
			dialog.ShowDialog(owner)
		End Using
	End Sub
End Class
