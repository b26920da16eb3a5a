Option Explicit On
Option Strict On

''' <summary>
''' A borderless window shown while an application starts, with its product image and name.
''' It may own the dialogs raised during the start.
''' </summary>
Public Class SplashScreen : Inherits Form

	Private ReadOnly cImage As New PictureBox
	Private ReadOnly cTitle As New Label

	Public Sub New()
		Me.SuspendLayout()
		cImage.Location = New Point(24, 24)
		cImage.Size = New Size(64, 64)
		cImage.SizeMode = PictureBoxSizeMode.Zoom
		cTitle.Location = New Point(104, 24)
		cTitle.Size = New Size(272, 64)
		cTitle.TextAlign = ContentAlignment.MiddleLeft
		cTitle.Font = New Font(Me.Font.FontFamily, Me.Font.Size * 1.5!, FontStyle.Bold)
		Me.Controls.AddRange(New Control() {cImage, cTitle})
		Me.ClientSize = New Size(400, 112)
		Me.FormBorderStyle = FormBorderStyle.FixedSingle
		Me.ControlBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = FormStartPosition.CenterScreen
		Me.ResumeLayout(False)
	End Sub

	Public Property ProductImage() As Image
		Get
			Return cImage.Image
		End Get
		Set(ByVal value As Image)
			cImage.Image = value
		End Set
	End Property

	Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
		cTitle.Text = Me.Text
		MyBase.OnTextChanged(e)
	End Sub

	''' <summary>
	''' Closes the splash once the start is done.
	''' </summary>
	Public Sub CloseSplashScreen()
		Me.Close()
	End Sub
End Class
