Namespace DataChangeRequests
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataChangeRequestPrintPreview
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
      Me.components = New System.ComponentModel.Container()
      Dim ReportDataSource1 As Microsoft.Reporting.WinForms.ReportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource()
      Dim ReportDataSource2 As Microsoft.Reporting.WinForms.ReportDataSource = New Microsoft.Reporting.WinForms.ReportDataSource()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataChangeRequestPrintPreview))
      Me.DataChangeRequestPrintDataBindingSource = New System.Windows.Forms.BindingSource(Me.components)
      Me.CtlReportViewer = New Microsoft.Reporting.WinForms.ReportViewer()
      CType(Me.DataChangeRequestPrintDataBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'DataChangeRequestPrintDataBindingSource
      '
      Me.DataChangeRequestPrintDataBindingSource.DataSource = GetType(MiraRex.ApplicationCreator.WinForms.DataChangeRequests.DataChangeRequestPrintData)
      '
      'CtlReportViewer
      '
      Me.CtlReportViewer.Dock = System.Windows.Forms.DockStyle.Fill
      ReportDataSource1.Name = "MiraRex_ApplicationCreator_WinForms_DataChangeRequests_DataChangeRequestP" & _
    "rintData"
      ReportDataSource1.Value = Me.DataChangeRequestPrintDataBindingSource
      ReportDataSource2.Name = "MiraRex_ApplicationCreator_WinForms_DataChangeRequests_DataChangeRequestP" & _
    "rintData"
      ReportDataSource2.Value = Me.DataChangeRequestPrintDataBindingSource
      Me.CtlReportViewer.LocalReport.DataSources.Add(ReportDataSource1)
      Me.CtlReportViewer.LocalReport.DataSources.Add(ReportDataSource2)
      Me.CtlReportViewer.LocalReport.ReportEmbeddedResource = "MiraRex.ApplicationCreator.WinForms.DataChangeRequestReport.rdlc"
      Me.CtlReportViewer.Location = New System.Drawing.Point(0, 0)
      Me.CtlReportViewer.Name = "CtlReportViewer"
      Me.CtlReportViewer.Size = New System.Drawing.Size(482, 455)
      Me.CtlReportViewer.TabIndex = 0
      '
      'DataChangeRequestPrintPreview
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(482, 455)
      Me.Controls.Add(Me.CtlReportViewer)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Name = "DataChangeRequestPrintPreview"
      Me.Text = "Datenänderungsvorschlag - Bericht"
      CType(Me.DataChangeRequestPrintDataBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents CtlReportViewer As Microsoft.Reporting.WinForms.ReportViewer
   Friend WithEvents DataChangeRequestPrintDataBindingSource As System.Windows.Forms.BindingSource

End Class
End Namespace
