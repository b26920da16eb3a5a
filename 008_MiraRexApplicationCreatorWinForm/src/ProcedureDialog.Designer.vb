Partial Class ProcedureDialog
  Inherits MiraRex.WinForms.StandardForms.OptionDialogBase

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
        Dim disposable As IDisposable = TryCast(exporter, IDisposable)
        If disposable IsNot Nothing Then
          disposable.Dispose()
          disposable = Nothing
        End If

      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' Required method for Designer support - do not modify 
  ''' the contents of this method with the code editor.
  ''' </summary>
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()

    Me.CRemember = New System.Windows.Forms.CheckBox()
    Me.CClear = New System.Windows.Forms.Button()
    Me.CLaunchWizard = New System.Windows.Forms.Button()
    Me.CtlToolTip = New System.Windows.Forms.ToolTip(Me.components)
    Me.SuspendLayout()
    '
    'cMainPanel
    '
    Me.cMainPanel.Size = New System.Drawing.Size(312, 240)
    '
    'cButtonOk
    '
    Me.cButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cButtonOk.Location = New System.Drawing.Point(334, 16)
    Me.cButtonOk.Size = New System.Drawing.Size(120, 32)
    '
    'cButtonCancel
    '
    Me.cButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.cButtonCancel.Location = New System.Drawing.Point(334, 56)
    Me.cButtonCancel.Size = New System.Drawing.Size(120, 32)
    '
    'CRemember
    '
    Me.CRemember.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CRemember.AutoSize = True
    Me.CRemember.Location = New System.Drawing.Point(348, 151)
    Me.CRemember.Name = "CRemember"
    Me.CRemember.Size = New System.Drawing.Size(77, 21)
    Me.CRemember.TabIndex = 4
    Me.CRemember.Text = "merken"
    Me.CRemember.UseVisualStyleBackColor = True
    '
    'CClear
    '
    Me.CClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CClear.Location = New System.Drawing.Point(334, 113)
    Me.CClear.Name = "CClear"
    Me.CClear.Size = New System.Drawing.Size(120, 32)
    Me.CClear.TabIndex = 3
    Me.CClear.Text = "Leeren"
    Me.CClear.UseVisualStyleBackColor = True
    '
    'CLaunchWizard
    '
    Me.CLaunchWizard.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.CLaunchWizard.Location = New System.Drawing.Point(334, 178)
    Me.CLaunchWizard.Name = "CLaunchWizard"
    Me.CLaunchWizard.Size = New System.Drawing.Size(120, 32)
    Me.CLaunchWizard.TabIndex = 5
    Me.CLaunchWizard.Text = "Aufzeichnen..."
    Me.CLaunchWizard.UseVisualStyleBackColor = True
    '
    'ProcedureDialog
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(466, 274)
    Me.Controls.Add(Me.CLaunchWizard)
    Me.Controls.Add(Me.CRemember)
    Me.Controls.Add(Me.CClear)
    Me.Name = "ProcedureDialog"
    Me.Text = "Prozedur ausführen"
    Me.Controls.SetChildIndex(Me.CClear, 0)
    Me.Controls.SetChildIndex(Me.cButtonOk, 0)
    Me.Controls.SetChildIndex(Me.CRemember, 0)
    Me.Controls.SetChildIndex(Me.CLaunchWizard, 0)
    Me.Controls.SetChildIndex(Me.cButtonCancel, 0)
    Me.Controls.SetChildIndex(Me.cMainPanel, 0)
    Me.ResumeLayout(False)
    Me.PerformLayout()

    Me.CtlToolTip.AutoPopDelay = 30000
  End Sub

  Friend WithEvents CRemember As System.Windows.Forms.CheckBox
  Friend WithEvents CClear As System.Windows.Forms.Button
  Friend WithEvents CLaunchWizard As System.Windows.Forms.Button
  Friend WithEvents CtlToolTip As System.Windows.Forms.ToolTip
End Class
