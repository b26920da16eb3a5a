<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RecursiveReferenceTableControl
    Inherits ReferenceBoxBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RecursiveReferenceTableControl))
        Me.CtlRecursiveReferenceTreeComboBox = New MiraRex.ApplicationCreator.WinForms.RecursiveReferenceTableControl.RecursiveReferenceTreeComboBox
        Me.cPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'cPanel
        '
        Me.cPanel.Controls.Add(Me.CtlRecursiveReferenceTreeComboBox)
        '
        'CtlRecursiveReferenceTreeComboBox
        '
        Me.CtlRecursiveReferenceTreeComboBox.BackColor = System.Drawing.SystemColors.Control
        Me.CtlRecursiveReferenceTreeComboBox.DatabaseValue = resources.GetObject("CtlRecursiveReferenceTreeComboBox.DatabaseValue")
        Me.CtlRecursiveReferenceTreeComboBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlRecursiveReferenceTreeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CtlRecursiveReferenceTreeComboBox.Field = Nothing
        Me.CtlRecursiveReferenceTreeComboBox.FormattingEnabled = True
        Me.CtlRecursiveReferenceTreeComboBox.Location = New System.Drawing.Point(0, 0)
        Me.CtlRecursiveReferenceTreeComboBox.Name = "CtlRecursiveReferenceTreeComboBox"
        Me.CtlRecursiveReferenceTreeComboBox.NoEdit = False
        Me.CtlRecursiveReferenceTreeComboBox.Size = New System.Drawing.Size(168, 24)
        Me.CtlRecursiveReferenceTreeComboBox.TabIndex = 0
        '
        'RecursiveReferenceTableControl
        '
        Me.Name = "RecursiveReferenceTableControl"
        Me.cPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CtlRecursiveReferenceTreeComboBox As MiraRex.ApplicationCreator.WinForms.RecursiveReferenceTableControl.RecursiveReferenceTreeComboBox

End Class
