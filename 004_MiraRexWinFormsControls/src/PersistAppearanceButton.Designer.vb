Partial Class PersistAppearanceButton
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.cToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.cButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cButton
        '
        Me.cButton.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cButton.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cButton.Font = New System.Drawing.Font("Webdings", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.cButton.Location = New System.Drawing.Point(0, 0)
        Me.cButton.Name = "cButton"
        Me.cButton.Size = New System.Drawing.Size(24, 24)
        Me.cButton.TabIndex = 0
        Me.cButton.TabStop = False
        Me.cToolTip.SetToolTip(Me.cButton, "Fensterlayout merken")
        '
        'PersistAppearanceButton
        '
        Me.Controls.Add(Me.cButton)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "PersistAppearanceButton"
        Me.Size = New System.Drawing.Size(24, 24)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cToolTip As System.Windows.Forms.ToolTip
    Protected WithEvents cButton As System.Windows.Forms.Button

End Class
