Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiValueFieldControl
    Inherits ReferenceBox

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CtlText = New TextBoxExtended
        Me.cPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cSearch
        '
        Me.cSearch.Location = New System.Drawing.Point(192, 0)
        '
        'cPanel
        '
        Me.cPanel.Controls.Add(Me.CtlText)
        Me.cPanel.Size = New System.Drawing.Size(192, 24)
        '
        'cBrowse
        '
        Me.cBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!)
        Me.cToolTip.SetToolTip(Me.cBrowse, "Anzeigen (Strg+O)")
        '
        'cClear
        '
        Me.cToolTip.SetToolTip(Me.cClear, "Leeren (Entf)")
        '
        'CtlText
        '
        Me.CtlText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlText.Location = New System.Drawing.Point(0, 0)
        Me.CtlText.Name = "CtlText"
        Me.CtlText.ReadOnly = True
        Me.CtlText.Size = New System.Drawing.Size(192, 22)
        Me.CtlText.TabIndex = 0
        '
        'MultiValueFieldControl
        '
        Me.Name = "MultiValueFieldControl"
        Me.SearchEnabled = False
        Me.SearchVisible = False
        Me.cPanel.ResumeLayout(False)
        Me.cPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlText As MiraRex.WinForms.Controls.TextBoxExtended
End Class
