<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataOverviewWizardStepControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CtlDataOverviewControl = New MiraRex.ApplicationCreator.WinForms.DataOverviewControl
        Me.SuspendLayout()
        '
        'CtlDataOverviewControl
        '
        Me.CtlDataOverviewControl.AutoSize = True
        Me.CtlDataOverviewControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlDataOverviewControl.Location = New System.Drawing.Point(0, 0)
        Me.CtlDataOverviewControl.Name = "CtlDataOverviewControl"
        Me.CtlDataOverviewControl.Size = New System.Drawing.Size(51, 17)
        Me.CtlDataOverviewControl.TabIndex = 0
        '
        'DataOverviewWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CtlDataOverviewControl)
        Me.Name = "DataOverviewWizardStepControl"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CtlDataOverviewControl As MiraRex.ApplicationCreator.WinForms.DataOverviewControl

End Class
