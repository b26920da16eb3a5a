<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FindMaxRowsDialog
	Inherits MiraRex.WinForms.StandardForms.VisualStyleForm

	'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

	Friend WithEvents FullSelectLabel1 As MiraRex.WinForms.Controls.FullSelectLabel
	Friend WithEvents CMaxRows As System.Windows.Forms.ComboBox
	Friend WithEvents COk As System.Windows.Forms.Button
	Friend WithEvents CCancel As System.Windows.Forms.Button
	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.FullSelectLabel1 = New MiraRex.WinForms.Controls.FullSelectLabel
		Me.CMaxRows = New System.Windows.Forms.ComboBox
		Me.COk = New System.Windows.Forms.Button
		Me.CCancel = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'FullSelectLabel1
		'
		Me.FullSelectLabel1.FilledWithPoints = False
		Me.FullSelectLabel1.Location = New System.Drawing.Point(16, 24)
		Me.FullSelectLabel1.Name = "FullSelectLabel1"
		Me.FullSelectLabel1.Size = New System.Drawing.Size(144, 23)
		Me.FullSelectLabel1.TabIndex = 0
		Me.FullSelectLabel1.Text = "&Max. Trefferanzahl:"
		'
		'CMaxRows
		'
		Me.CMaxRows.Items.AddRange(New Object() {"10", "100", "1000", "2000", "5000", "10000"})
		Me.CMaxRows.Location = New System.Drawing.Point(16, 48)
		Me.CMaxRows.Name = "CMaxRows"
		Me.CMaxRows.Size = New System.Drawing.Size(121, 24)
		Me.CMaxRows.TabIndex = 1
		'
		'COk
		'
		Me.COk.Location = New System.Drawing.Point(176, 16)
		Me.COk.Name = "COk"
		Me.COk.Size = New System.Drawing.Size(88, 32)
		Me.COk.TabIndex = 2
		Me.COk.Text = "OK"
		'
		'CCancel
		'
		Me.CCancel.CausesValidation = False
		Me.CCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.CCancel.Location = New System.Drawing.Point(176, 56)
		Me.CCancel.Name = "CCancel"
		Me.CCancel.Size = New System.Drawing.Size(88, 32)
		Me.CCancel.TabIndex = 3
		Me.CCancel.Text = "Abbrechen"
		'
		'FindMaxRowsDialog
		'
		Me.AcceptButton = Me.COk
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.CancelButton = Me.CCancel
		Me.ClientSize = New System.Drawing.Size(282, 106)
		Me.ControlBox = False
		Me.Controls.Add(Me.CCancel)
		Me.Controls.Add(Me.COk)
		Me.Controls.Add(Me.CMaxRows)
		Me.Controls.Add(Me.FullSelectLabel1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FindMaxRowsDialog"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Suchoptionen"
		Me.ResumeLayout(False)

	End Sub

End Class
