<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdHocAnalysisQueryDefinitionFieldControl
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
        Me.CEdit = New System.Windows.Forms.Button
        Me.CContentLabel = New System.Windows.Forms.Label
        Me.CFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel
        Me.CExecute = New System.Windows.Forms.Button
        Me.CLiveLink = New System.Windows.Forms.Button
        Me.CFlowLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CContentLabel
        '
        Me.CContentLabel.AutoSize = True
        Me.CFlowLayoutPanel.SetFlowBreak(Me.CContentLabel, True)
        Me.CContentLabel.Location = New System.Drawing.Point(3, 0)
        Me.CContentLabel.Name = "CContentLabel"
        Me.CContentLabel.Size = New System.Drawing.Size(229, 17)
        Me.CContentLabel.TabIndex = 1
        Me.CContentLabel.Text = "Die Abfrage ist noch nicht definiert."
        '
        'CFlowLayoutPanel
        '
        Me.CFlowLayoutPanel.Controls.Add(Me.CContentLabel)
        Me.CFlowLayoutPanel.Controls.Add(Me.CExecute)
        Me.CFlowLayoutPanel.Controls.Add(Me.CEdit)
        Me.CFlowLayoutPanel.Controls.Add(Me.CLiveLink)
        Me.CFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CFlowLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.CFlowLayoutPanel.Name = "CFlowLayoutPanel"
        Me.CFlowLayoutPanel.Size = New System.Drawing.Size(360, 112)
        Me.CFlowLayoutPanel.TabIndex = 0
        '
        'CExecute
        '
        Me.CExecute.AutoSize = True
        Me.CExecute.Enabled = False
        Me.CExecute.Location = New System.Drawing.Point(3, 20)
        Me.CExecute.Name = "CExecute"
        Me.CExecute.Size = New System.Drawing.Size(148, 27)
        Me.CExecute.TabIndex = 1
        Me.CExecute.Text = "Abfrage ausführen..."
        Me.CExecute.UseVisualStyleBackColor = True
        '
        'CEdit
        '
        Me.CEdit.AutoSize = True
        Me.CEdit.Enabled = False
        Me.CEdit.Location = New System.Drawing.Point(157, 20)
        Me.CEdit.Name = "CEdit"
        Me.CEdit.Size = New System.Drawing.Size(152, 27)
        Me.CEdit.TabIndex = 2
        Me.CEdit.Text = "Abfrage bearbeiten..."
        Me.CEdit.UseVisualStyleBackColor = True
        '
        'CLiveLink
        '
        Me.CLiveLink.AutoSize = True
        Me.CLiveLink.Location = New System.Drawing.Point(3, 53)
        Me.CLiveLink.Name = "CLiveLink"
        Me.CLiveLink.Size = New System.Drawing.Size(142, 27)
        Me.CLiveLink.TabIndex = 3
        Me.CLiveLink.Text = "Live-Verknüpfung..."
        Me.CLiveLink.UseVisualStyleBackColor = True
        '
        'AdHocAnalysisQueryDefinitionFieldControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CFlowLayoutPanel)
        Me.Name = "AdHocAnalysisQueryDefinitionFieldControl"
        Me.Size = New System.Drawing.Size(360, 112)
        Me.CFlowLayoutPanel.ResumeLayout(False)
        Me.CFlowLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CEdit As System.Windows.Forms.Button
    Friend WithEvents CContentLabel As System.Windows.Forms.Label
    Friend WithEvents CFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents CExecute As System.Windows.Forms.Button
    Friend WithEvents CLiveLink As System.Windows.Forms.Button

End Class
