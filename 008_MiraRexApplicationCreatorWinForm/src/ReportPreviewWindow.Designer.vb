<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ReportPreviewWindow
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportPreviewWindow))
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
        Me.CReportViewer.Name = "CReportViewer"
        Me.CReportViewer.ProcessingMode = Microsoft.Reporting.WinForms.ProcessingMode.Remote
        Me.CReportViewer.ShowCredentialPrompts = False
        Me.CReportViewer.ShowParameterPrompts = False
        Me.CReportViewer.Size = New System.Drawing.Size(742, 497)
        Me.CReportViewer.TabIndex = 0
        Me.CReportViewer.Visible = False
        Me.CReportViewer.ZoomMode = Microsoft.Reporting.WinForms.ZoomMode.PageWidth
        '
        'CRenderingImpossibleLabel
        '
        Me.CRenderingImpossibleLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CRenderingImpossibleLabel.Location = New System.Drawing.Point(0, 0)
        Me.CRenderingImpossibleLabel.Name = "CRenderingImpossibleLabel"
        Me.CRenderingImpossibleLabel.Size = New System.Drawing.Size(742, 497)
        Me.CRenderingImpossibleLabel.TabIndex = 1
        Me.CRenderingImpossibleLabel.Text = "Damit die Übersicht angezeigt werden kann, müssen die Optionen für den Berichtsse" & _
            "rver eingestellt und der Berichtsserver verfügbar sein."
        Me.CRenderingImpossibleLabel.Visible = False
        '
        'ReportPreviewWindow
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(742, 497)
        Me.Controls.Add(Me.CReportViewer)
        Me.Controls.Add(Me.CRenderingImpossibleLabel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "ReportPreviewWindow"
        Me.ShowInTaskbar = False
        Me.Text = "Berichtsvorschau"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CReportViewer As Microsoft.Reporting.WinForms.ReportViewer
    Friend WithEvents CRenderingImpossibleLabel As System.Windows.Forms.Label

End Class
