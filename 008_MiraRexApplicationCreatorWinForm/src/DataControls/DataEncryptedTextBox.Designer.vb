Namespace DataControls
Partial Public Class DataEncryptedTextBox
    Inherits System.Windows.Forms.UserControl

    'UserControl1 überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    Private WithEvents CPassword1 As DataTextBox
    Private WithEvents CPassword2 As DataTextBox
    Private WithEvents CWindowsPassword As DataTextBox
    Private WithEvents CPassword2Label As Global.System.Windows.Forms.Label
    Private WithEvents CWindowsPasswordLabel As Global.System.Windows.Forms.Label

    'Hinweis: Die folgende Prozedur wird vom Windows Form-Designer benötigt.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As Global.System.ComponentModel.ComponentResourceManager = New Global.System.ComponentModel.ComponentResourceManager(GetType(DataEncryptedTextBox))
		Me.CPassword1 = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
		Me.CPassword2Label = New Global.System.Windows.Forms.Label
		Me.CPassword2 = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
		Me.CWindowsPasswordLabel = New Global.System.Windows.Forms.Label
		Me.CWindowsPassword = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
		Me.SuspendLayout()
		'
		'CPassword1
		'
		Me.CPassword1.DatabaseValue = resources.GetObject("CPassword1.DatabaseValue")
		Me.CPassword1.Field = Nothing
		Me.CPassword1.Location = New Global.System.Drawing.Point(0, 0)
		Me.CPassword1.Name = "CPassword1"
		Me.CPassword1.NoEdit = False
		Me.CPassword1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.CPassword1.Size = New Global.System.Drawing.Size(100, 22)
		Me.CPassword1.TabIndex = 0
		'
		'CPassword2Label
		'
		Me.CPassword2Label.Location = New Global.System.Drawing.Point(112, 0)
		Me.CPassword2Label.Name = "CPassword2Label"
		Me.CPassword2Label.Size = New Global.System.Drawing.Size(128, 23)
		Me.CPassword2Label.TabIndex = 1
		Me.CPassword2Label.Text = "Bitte wiederholen:"
		Me.CPassword2Label.TextAlign = Global.System.Drawing.ContentAlignment.TopRight
		'
		'CPassword2
		'
		Me.CPassword2.DatabaseValue = resources.GetObject("CPassword2.DatabaseValue")
		Me.CPassword2.Field = Nothing
		Me.CPassword2.Location = New Global.System.Drawing.Point(248, 0)
		Me.CPassword2.Name = "CPassword2"
		Me.CPassword2.NoEdit = False
		Me.CPassword2.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.CPassword2.Size = New Global.System.Drawing.Size(100, 22)
		Me.CPassword2.TabIndex = 2
		'
		'CWindowsPasswordLabel
		'
		Me.CWindowsPasswordLabel.Location = New Global.System.Drawing.Point(0, 25)
		Me.CWindowsPasswordLabel.Name = "CWindowsPasswordLabel"
		Me.CWindowsPasswordLabel.Size = New Global.System.Drawing.Size(240, 39)
		Me.CWindowsPasswordLabel.TabIndex = 3
		Me.CWindowsPasswordLabel.Text = "Bitte mit Ihrem aktuellen Windows-Kennwort bestätigen:"
		Me.CWindowsPasswordLabel.TextAlign = Global.System.Drawing.ContentAlignment.TopRight
		'
		'CWindowsPassword
		'
		Me.CWindowsPassword.DatabaseValue = resources.GetObject("CWindowsPassword.DatabaseValue")
		Me.CWindowsPassword.Field = Nothing
		Me.CWindowsPassword.Location = New Global.System.Drawing.Point(248, 40)
		Me.CWindowsPassword.Name = "CWindowsPassword"
		Me.CWindowsPassword.NoEdit = False
		Me.CWindowsPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.CWindowsPassword.Size = New Global.System.Drawing.Size(100, 22)
		Me.CWindowsPassword.TabIndex = 4
		'
		'DataEncryptedTextBox
		'
		Me.Controls.Add(Me.CWindowsPassword)
		Me.Controls.Add(Me.CWindowsPasswordLabel)
		Me.Controls.Add(Me.CPassword2)
		Me.Controls.Add(Me.CPassword2Label)
		Me.Controls.Add(Me.CPassword1)
		Me.Name = "DataEncryptedTextBox"
		Me.Size = New Global.System.Drawing.Size(352, 64)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
End Namespace
