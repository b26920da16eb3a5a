<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FieldValuePairWizardStepControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
                components.Dispose()

                If Not CFieldEntry Is Nothing Then
                    CFieldEntry.Dispose()
                    CFieldEntry = Nothing
                End If

                If myWizardStep IsNot Nothing Then
                    myWizardStep.Dispose()
                    myWizardStep = Nothing
                End If

            End If

            myWizardStep = Nothing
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
        Dim ShortcutGenerator1 As MiraRex.WinForms.StandardForms.ShortcutGenerator = New MiraRex.WinForms.StandardForms.ShortcutGenerator()
        Me.CFieldEntry = New MiraRex.ApplicationCreator.WinForms.FieldEntry()
        Me.SuspendLayout()
        '
        'CFieldEntry
        '
        Me.CFieldEntry.AutoScroll = True
        Me.CFieldEntry.Description = ""
        Me.CFieldEntry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CFieldEntry.ForcedMinLabelWidth = 0
        Me.CFieldEntry.Location = New System.Drawing.Point(0, 0)
        Me.CFieldEntry.Name = "CFieldEntry"
        Me.CFieldEntry.ShortcutGenerator = ShortcutGenerator1
        Me.CFieldEntry.Size = New System.Drawing.Size(256, 256)
        Me.CFieldEntry.TabIndex = 1
        '
        'FieldValuePairWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CFieldEntry)
        Me.Name = "FieldValuePairWizardStepControl"
        Me.Size = New System.Drawing.Size(256, 256)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CFieldEntry As FieldEntry
End Class
