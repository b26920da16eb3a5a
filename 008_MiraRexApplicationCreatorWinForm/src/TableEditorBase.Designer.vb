Partial Class TableEditorBase
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang des Formulars.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Forms-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Forms-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.CtlToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'TableEditorBase
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Name = "TableEditorBase"
        Me.ResumeLayout(False)
        '
        'CtlToolTip
        '
        Me.CtlToolTip.AutoPopDelay = 30000

    End Sub

    Friend WithEvents CtlToolTip As System.Windows.Forms.ToolTip

End Class
