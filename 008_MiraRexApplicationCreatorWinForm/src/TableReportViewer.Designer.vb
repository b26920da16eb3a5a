Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TableReportViewer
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
		Me.CReportViewer = New Microsoft.Reporting.WinForms.ReportViewer()
		Me.CRenderingImpossibleLabel = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'CReportViewer
		'
		Me.CReportViewer.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.CReportViewer.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CReportViewer.DocumentMapWidth = 300
		Me.CReportViewer.Location = New System.Drawing.Point(0, 0)
		Me.CReportViewer.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
		Me.CReportViewer.Name = "CReportViewer"
		Me.CReportViewer.ProcessingMode = Microsoft.Reporting.WinForms.ProcessingMode.Remote
		Me.CReportViewer.ShowCredentialPrompts = False
		Me.CReportViewer.ShowParameterPrompts = False
		Me.CReportViewer.Size = New System.Drawing.Size(354, 360)
		Me.CReportViewer.TabIndex = 0
		Me.CReportViewer.Visible = False
		'
		'CRenderingImpossibleLabel
		'
		Me.CRenderingImpossibleLabel.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CRenderingImpossibleLabel.Location = New System.Drawing.Point(0, 0)
		Me.CRenderingImpossibleLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.CRenderingImpossibleLabel.Name = "CRenderingImpossibleLabel"
		Me.CRenderingImpossibleLabel.Size = New System.Drawing.Size(354, 360)
		Me.CRenderingImpossibleLabel.TabIndex = 1
		Me.CRenderingImpossibleLabel.Text = "Damit die Übersicht angezeigt werden kann, müssen die Optionen für den Berichtsse" & _
		"rver eingestellt und der Berichtsserver verfügbar sein."
		Me.CRenderingImpossibleLabel.Visible = False
		'
		'TableReportViewer
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.CReportViewer)
		Me.Controls.Add(Me.CRenderingImpossibleLabel)
		Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
		Me.Name = "TableReportViewer"
		Me.Size = New System.Drawing.Size(354, 360)
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents CReportViewer As Microsoft.Reporting.WinForms.ReportViewer
	Friend WithEvents CRenderingImpossibleLabel As System.Windows.Forms.Label


End Class
