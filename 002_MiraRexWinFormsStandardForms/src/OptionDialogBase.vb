Option Explicit On
Option Strict On

''' <summary>
''' Base of dialogs with a content panel on the left and OK and Cancel buttons on the right.
''' Derived dialogs handle cButtonOk.Click themselves; Cancel closes the dialog.
''' </summary>
Public Class OptionDialogBase : Inherits VisualStyleForm

	Protected WithEvents cMainPanel As Panel
	Protected WithEvents cButtonOk As Button
	Protected WithEvents cButtonCancel As Button

	Public Sub New()
		cMainPanel = New Panel
		cButtonOk = New Button
		cButtonCancel = New Button
		Me.SuspendLayout()
		cMainPanel.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
		cMainPanel.Location = New Point(8, 8)
		cMainPanel.Size = New Size(346, 258)
		cMainPanel.Name = "cMainPanel"
		cMainPanel.TabIndex = 0
		cButtonOk.Anchor = AnchorStyles.Top Or AnchorStyles.Right
		cButtonOk.Location = New Point(370, 8)
		cButtonOk.Size = New Size(88, 32)
		cButtonOk.Name = "cButtonOk"
		cButtonOk.TabIndex = 1
		cButtonOk.Text = "OK"
		cButtonCancel.Anchor = AnchorStyles.Top Or AnchorStyles.Right
		cButtonCancel.DialogResult = DialogResult.Cancel
		cButtonCancel.Location = New Point(370, 48)
		cButtonCancel.Size = New Size(88, 32)
		cButtonCancel.Name = "cButtonCancel"
		cButtonCancel.TabIndex = 2
		cButtonCancel.Text = "Abbrechen"
		Me.AcceptButton = cButtonOk
		Me.CancelButton = cButtonCancel
		Me.ClientSize = New Size(466, 274)
		Me.Controls.AddRange(New Control() {cMainPanel, cButtonOk, cButtonCancel})
		Me.FormBorderStyle = FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = FormStartPosition.CenterParent
		Me.ResumeLayout(False)
	End Sub

	''' <summary>
	''' Removes the data bindings of every control of the dialog, so the bound sources are no
	''' longer read or written by it.
	''' </summary>
	Protected Sub ClearBindings()
		ClearBindings(Me)
	End Sub

	Private Shared Sub ClearBindings(ByVal parent As Control)
		For Each child As Control In parent.Controls
			child.DataBindings.Clear()
			ClearBindings(child)
		Next
	End Sub
End Class
