Partial Class RowSequenceList
	Inherits System.Windows.Forms.UserControl

#Region "Component initialization stuff"

	Private components As System.ComponentModel.IContainer

	Protected Overloads Overrides Sub Dispose(disposing As Boolean)
		If (disposing) Then
			If (Not (Me.components) Is Nothing) Then
				Me.components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

#Region "Component Designer generated code"

	''' <summary>
	''' Required method for Designer support - do not modify 
	''' the contents of this method with the code editor.
	''' </summary>
	<DebuggerStepThrough()>
	Private Sub InitializeComponent()
		Me.cPanel = New MiraRex.WinForms.Controls.GradientPanel()
		Me.cListBox = New MiraRex.ApplicationCreator.WinForms.DragDropListBox()
		Me.cButtonInsert = New System.Windows.Forms.Button()
		Me.cButtonUp = New MiraRex.WinForms.Controls.RepeatButton()
		Me.cButtonDown = New MiraRex.WinForms.Controls.RepeatButton()
		Me.cPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'cPanel
		'
		Me.cPanel.BackColor = System.Drawing.SystemColors.Control
		Me.cPanel.BackColor2 = System.Drawing.SystemColors.Control
		Me.cPanel.BackGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
		Me.cPanel.Controls.Add(Me.cListBox)
		Me.cPanel.Controls.Add(Me.cButtonInsert)
		Me.cPanel.Controls.Add(Me.cButtonUp)
		Me.cPanel.Controls.Add(Me.cButtonDown)
		Me.cPanel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.cPanel.Location = New System.Drawing.Point(0, 0)
		Me.cPanel.Name = "cPanel"
		Me.cPanel.Size = New System.Drawing.Size(176, 152)
		Me.cPanel.TabIndex = 0
		'
		'cListBox
		'
		Me.cListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
           Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.cListBox.BackColor = System.Drawing.SystemColors.Control
		Me.cListBox.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.cListBox.DraggingEnabled = False
		Me.cListBox.ForeColor = System.Drawing.SystemColors.WindowText
		Me.cListBox.IntegralHeight = False
		Me.cListBox.ItemHeight = 16
		Me.cListBox.Location = New System.Drawing.Point(8, 8)
		Me.cListBox.Name = "cListBox"
		Me.cListBox.Size = New System.Drawing.Size(160, 104)
		Me.cListBox.TabIndex = 1
		'
		'cButtonInsert
		'
		Me.cButtonInsert.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cButtonInsert.BackColor = System.Drawing.SystemColors.Control
		Me.cButtonInsert.Location = New System.Drawing.Point(8, 120)
		Me.cButtonInsert.Name = "cButtonInsert"
		Me.cButtonInsert.Size = New System.Drawing.Size(88, 24)
		Me.cButtonInsert.TabIndex = 2
		Me.cButtonInsert.Text = "Einfügen"
		Me.cButtonInsert.UseVisualStyleBackColor = False
		'
		'cButtonUp
		'
		Me.cButtonUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cButtonUp.BackColor = System.Drawing.SystemColors.Control
		Me.cButtonUp.Font = New System.Drawing.Font("Wingdings", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
		Me.cButtonUp.Location = New System.Drawing.Point(104, 120)
		Me.cButtonUp.Name = "cButtonUp"
		Me.cButtonUp.Size = New System.Drawing.Size(32, 24)
		Me.cButtonUp.TabIndex = 2
		Me.cButtonUp.Text = "é"
		Me.cButtonUp.UseVisualStyleBackColor = False
		'
		'cButtonDown
		'
		Me.cButtonDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cButtonDown.BackColor = System.Drawing.SystemColors.Control
		Me.cButtonDown.Font = New System.Drawing.Font("Wingdings", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
		Me.cButtonDown.Location = New System.Drawing.Point(136, 120)
		Me.cButtonDown.Name = "cButtonDown"
		Me.cButtonDown.Size = New System.Drawing.Size(32, 24)
		Me.cButtonDown.TabIndex = 3
		Me.cButtonDown.Text = "ê"
		Me.cButtonDown.UseVisualStyleBackColor = False
		'
		'RowSequenceList
		'
		Me.BackColor = System.Drawing.SystemColors.InactiveCaption
		Me.Controls.Add(Me.cPanel)
		Me.Name = "RowSequenceList"
		Me.Size = New System.Drawing.Size(176, 152)
		Me.cPanel.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

#End Region

#End Region ' Component initialization stuff

	Protected WithEvents cPanel As MiraRex.WinForms.Controls.GradientPanel
	Protected WithEvents cListBox As DragDropListBox
	Protected WithEvents cButtonInsert As System.Windows.Forms.Button
	Protected WithEvents cButtonUp As MiraRex.WinForms.Controls.RepeatButton
	Protected WithEvents cButtonDown As MiraRex.WinForms.Controls.RepeatButton

End Class
