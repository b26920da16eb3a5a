Partial Class OptionDialog
    Inherits MiraRex.WinForms.StandardForms.OptionDialogBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents CtlToolTip As System.Windows.Forms.ToolTip

    Friend WithEvents cFieldEntry As MiraRex.ApplicationCreator.WinForms.FieldEntry
    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CtlToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cFieldEntry = New MiraRex.ApplicationCreator.WinForms.FieldEntry()
        Me.cMainPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cMainPanel
        '
        Me.cMainPanel.Controls.Add(Me.cFieldEntry)
        '
        'cButtonOk
        '
        Me.cButtonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'cButtonCancel
        '
        Me.cButtonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        '
        'cFieldEntry
        '
        Me.cFieldEntry.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cFieldEntry.AutoScroll = True
        Me.cFieldEntry.Description = ""
        Me.cFieldEntry.ForcedMinLabelWidth = 0
        Me.cFieldEntry.Location = New System.Drawing.Point(0, 0)
        Me.cFieldEntry.Name = "cFieldEntry"
        Me.cFieldEntry.Size = New System.Drawing.Size(100, 100)
        Me.cFieldEntry.TabIndex = 0
        '
        'OptionDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(466, 274)
        Me.Name = "OptionDialog"
        Me.cMainPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.CtlToolTip.AutoPopDelay = 30000

    End Sub

End Class
