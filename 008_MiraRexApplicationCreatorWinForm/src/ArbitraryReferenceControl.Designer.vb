<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ArbitraryReferenceControl
    Inherits MiraRex.WinForms.Controls.ReferenceBox

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CtlText = New MiraRex.WinForms.Controls.TextBoxExtended()
        Me.cPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cPanel
        '
        Me.cPanel.Controls.Add(Me.CtlText)
        '
        'CtlText
        '
        Me.CtlText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlText.Location = New System.Drawing.Point(0, 0)
        Me.CtlText.Name = "CtlText"
        Me.CtlText.ReadOnly = True
        Me.CtlText.Size = New System.Drawing.Size(168, 22)
        Me.CtlText.TabIndex = 0
        '
        'BrowseEnabled
        '
        Me.BrowseEnabled = False
        '
        'ArbitraryReferenceControl
        '
        Me.Name = "ArbitraryReferenceControl"
        '
        'SearchEnabled
        ' 
        Me.SearchEnabled = False
        Me.cPanel.ResumeLayout(False)
        Me.cPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlText As MiraRex.WinForms.Controls.TextBoxExtended

End Class
