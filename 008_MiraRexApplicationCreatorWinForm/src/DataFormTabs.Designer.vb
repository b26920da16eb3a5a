<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataFormTabs
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected WithEvents cTabs As System.Windows.Forms.TabControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cTabs = New System.Windows.Forms.TabControl()
        Me.SuspendLayout()
        '
        'cTabs
        '
        Me.cTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cTabs.Location = New System.Drawing.Point(8, 8)
        Me.cTabs.Name = "cTabs"
        Me.cTabs.SelectedIndex = 0
        Me.cTabs.Size = New System.Drawing.Size(472, 320)
        Me.cTabs.TabIndex = 0
        '
        'DataFormTabs
        '
        Me.Controls.Add(Me.cTabs)
        Me.Name = "DataFormTabs"
        Me.Size = New System.Drawing.Size(488, 336)
        Me.ResumeLayout(False)

    End Sub

End Class
