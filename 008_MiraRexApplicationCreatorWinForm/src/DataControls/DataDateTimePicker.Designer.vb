Imports System.Windows.Forms

Namespace DataControls
Partial Class DataDateTimePicker
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    Friend WithEvents CHasValue As CheckBox
    Friend WithEvents CFlowLayoutPanel As FlowLayoutPanel
    Friend WithEvents CDateTimePicker As DateTimePicker

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CHasValue = New System.Windows.Forms.CheckBox()
        Me.CDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.CFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.CFlowLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CHasValue
        '
        Me.CHasValue.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CHasValue.AutoSize = True
        Me.CHasValue.Location = New System.Drawing.Point(3, 3)
        Me.CHasValue.Name = "CHasValue"
        Me.CHasValue.Size = New System.Drawing.Size(28, 31)
        Me.CHasValue.TabIndex = 0
        '
        'CDateTimePicker
        '
        Me.CDateTimePicker.Location = New System.Drawing.Point(37, 3)
        Me.CDateTimePicker.Name = "CDateTimePicker"
        Me.CDateTimePicker.Size = New System.Drawing.Size(181, 31)
        Me.CDateTimePicker.TabIndex = 1
        Me.CDateTimePicker.Visible = False
        '
        'CFlowLayoutPanel
        '
        Me.CFlowLayoutPanel.AutoSize = True
        Me.CFlowLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CFlowLayoutPanel.Controls.Add(Me.CHasValue)
        Me.CFlowLayoutPanel.Controls.Add(Me.CDateTimePicker)
        Me.CFlowLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.CFlowLayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.CFlowLayoutPanel.Name = "CFlowLayoutPanel"
        Me.CFlowLayoutPanel.Size = New System.Drawing.Size(221, 37)
        Me.CFlowLayoutPanel.TabIndex = 2
        Me.CFlowLayoutPanel.WrapContents = False
        '
        'DataDateTimePicker
        '
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.CFlowLayoutPanel)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "DataDateTimePicker"
        Me.Size = New System.Drawing.Size(221, 37)
        Me.CFlowLayoutPanel.ResumeLayout(False)
        Me.CFlowLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
