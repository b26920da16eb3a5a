<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GraphWizardStepControl
    Inherits WizardStepControlWithShortcutGeneratorBase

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
        Me.CtlMainTableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.CtlGraphViewer = New Microsoft.Msagl.GraphViewerGdi.GViewer()
        Me.CtlDescription = New System.Windows.Forms.TextBox()
        Me.CtlToolbarFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.CtlScaleToHeight = New System.Windows.Forms.Button()
        Me.CtlScaleToWidth = New System.Windows.Forms.Button()
        Me.CtlZoomIn = New System.Windows.Forms.Button()
        Me.CtlZoomOut = New System.Windows.Forms.Button()
        Me.CtlCopy = New System.Windows.Forms.Button()
        Me.CtlLegendLabel = New System.Windows.Forms.Label()
        Me.CtlCommandButtonFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.CtlToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CtlMainTableLayoutPanel.SuspendLayout()
        Me.CtlToolbarFlowLayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'CtlMainTableLayoutPanel
        '
        Me.CtlMainTableLayoutPanel.ColumnCount = 1
        Me.CtlMainTableLayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlGraphViewer, 0, 2)
        Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlDescription, 0, 0)
        Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlToolbarFlowLayoutPanel, 0, 1)
        Me.CtlMainTableLayoutPanel.Controls.Add(Me.CtlCommandButtonFlowLayoutPanel, 0, 3)
        Me.CtlMainTableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlMainTableLayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.CtlMainTableLayoutPanel.Name = "CtlMainTableLayoutPanel"
        Me.CtlMainTableLayoutPanel.RowCount = 4
        Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.CtlMainTableLayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.CtlMainTableLayoutPanel.Size = New System.Drawing.Size(300, 200)
        Me.CtlMainTableLayoutPanel.TabIndex = 0
        '
        'CtlGraphViewer
        '
        Me.CtlGraphViewer.AsyncLayout = False
        Me.CtlGraphViewer.AutoScroll = True
        Me.CtlGraphViewer.BackwardEnabled = False
        Me.CtlGraphViewer.BuildHitTree = True
        Me.CtlGraphViewer.CurrentLayoutMethod = Microsoft.Msagl.GraphViewerGdi.LayoutMethod.UseSettingsOfTheGraph
        Me.CtlGraphViewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlGraphViewer.ForwardEnabled = False
        Me.CtlGraphViewer.Graph = Nothing
        Me.CtlGraphViewer.LayoutAlgorithmSettingsButtonVisible = False
        Me.CtlGraphViewer.LayoutEditingEnabled = False
        Me.CtlGraphViewer.Location = New System.Drawing.Point(3, 106)
        Me.CtlGraphViewer.MouseHitDistance = 0.05R
        Me.CtlGraphViewer.Name = "CtlGraphViewer"
        Me.CtlGraphViewer.NavigationVisible = False
        Me.CtlGraphViewer.NeedToCalculateLayout = True
        Me.CtlGraphViewer.PanButtonPressed = True
        Me.CtlGraphViewer.SaveAsImageEnabled = True
        Me.CtlGraphViewer.SaveAsMsaglEnabled = False
        Me.CtlGraphViewer.SaveButtonVisible = True
        Me.CtlGraphViewer.SaveGraphButtonVisible = True
        Me.CtlGraphViewer.SaveInVectorFormatEnabled = True
        Me.CtlGraphViewer.Size = New System.Drawing.Size(294, 85)
        Me.CtlGraphViewer.TabIndex = 1
        Me.CtlGraphViewer.ToolBarIsVisible = False
        Me.CtlGraphViewer.ZoomF = 1.0R
        Me.CtlGraphViewer.ZoomWindowThreshold = 0.05R
        '
        'CtlDescription
        '
        Me.CtlDescription.AcceptsReturn = True
        Me.CtlDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CtlDescription.Cursor = System.Windows.Forms.Cursors.Default
        Me.CtlDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlDescription.Location = New System.Drawing.Point(3, 3)
        Me.CtlDescription.Multiline = True
        Me.CtlDescription.Name = "CtlDescription"
        Me.CtlDescription.ReadOnly = True
        Me.CtlDescription.Size = New System.Drawing.Size(294, 20)
        Me.CtlDescription.TabIndex = 2
        Me.CtlDescription.TabStop = False
        '
        'CtlToolbarFlowLayoutPanel
        '
        Me.CtlToolbarFlowLayoutPanel.AutoSize = True
        Me.CtlToolbarFlowLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CtlToolbarFlowLayoutPanel.Controls.Add(Me.CtlScaleToHeight)
        Me.CtlToolbarFlowLayoutPanel.Controls.Add(Me.CtlScaleToWidth)
        Me.CtlToolbarFlowLayoutPanel.Controls.Add(Me.CtlZoomIn)
        Me.CtlToolbarFlowLayoutPanel.Controls.Add(Me.CtlZoomOut)
        Me.CtlToolbarFlowLayoutPanel.Controls.Add(Me.CtlCopy)
        Me.CtlToolbarFlowLayoutPanel.Controls.Add(Me.CtlLegendLabel)
        Me.CtlToolbarFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlToolbarFlowLayoutPanel.Location = New System.Drawing.Point(3, 29)
        Me.CtlToolbarFlowLayoutPanel.Name = "CtlToolbarFlowLayoutPanel"
        Me.CtlToolbarFlowLayoutPanel.Size = New System.Drawing.Size(294, 71)
        Me.CtlToolbarFlowLayoutPanel.TabIndex = 3
        '
        'CtlScaleToHeight
        '
        Me.CtlScaleToHeight.Location = New System.Drawing.Point(3, 3)
        Me.CtlScaleToHeight.Name = "CtlScaleToHeight"
        Me.CtlScaleToHeight.Size = New System.Drawing.Size(75, 23)
        Me.CtlScaleToHeight.TabIndex = 0
        Me.CtlScaleToHeight.Text = "Höhe"
        Me.CtlScaleToHeight.UseVisualStyleBackColor = True
        '
        'CtlScaleToWidth
        '
        Me.CtlScaleToWidth.Location = New System.Drawing.Point(84, 3)
        Me.CtlScaleToWidth.Name = "CtlScaleToWidth"
        Me.CtlScaleToWidth.Size = New System.Drawing.Size(75, 23)
        Me.CtlScaleToWidth.TabIndex = 1
        Me.CtlScaleToWidth.Text = "Breite"
        Me.CtlScaleToWidth.UseVisualStyleBackColor = True
        '
        'CtlZoomIn
        '
        Me.CtlZoomIn.Location = New System.Drawing.Point(165, 3)
        Me.CtlZoomIn.Name = "CtlZoomIn"
        Me.CtlZoomIn.Size = New System.Drawing.Size(75, 23)
        Me.CtlZoomIn.TabIndex = 2
        Me.CtlZoomIn.Text = "+"
        Me.CtlZoomIn.UseVisualStyleBackColor = True
        '
        'CtlZoomOut
        '
        Me.CtlZoomOut.AutoSize = True
        Me.CtlZoomOut.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlZoomOut.Location = New System.Drawing.Point(3, 32)
        Me.CtlZoomOut.Name = "CtlZoomOut"
        Me.CtlZoomOut.Size = New System.Drawing.Size(75, 23)
        Me.CtlZoomOut.TabIndex = 3
        Me.CtlZoomOut.Text = "-"
        Me.CtlZoomOut.UseVisualStyleBackColor = True
        '
        'CtlCopy
        '
        Me.CtlToolbarFlowLayoutPanel.SetFlowBreak(Me.CtlCopy, True)
        Me.CtlCopy.Location = New System.Drawing.Point(84, 32)
        Me.CtlCopy.Name = "CtlCopy"
        Me.CtlCopy.Size = New System.Drawing.Size(75, 23)
        Me.CtlCopy.TabIndex = 4
        Me.CtlCopy.Text = "Kopieren"
        Me.CtlCopy.UseVisualStyleBackColor = True
        '
        'CtlLegendLabel
        '
        Me.CtlLegendLabel.AutoSize = True
        Me.CtlLegendLabel.Location = New System.Drawing.Point(3, 58)
        Me.CtlLegendLabel.Name = "CtlLegendLabel"
        Me.CtlLegendLabel.Size = New System.Drawing.Size(52, 13)
        Me.CtlLegendLabel.TabIndex = 5
        Me.CtlLegendLabel.Text = "Legende:"
        Me.CtlLegendLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CtlLegendLabel.Visible = False
        '
        'CtlCommandButtonFlowLayoutPanel
        '
        Me.CtlCommandButtonFlowLayoutPanel.AutoSize = True
        Me.CtlCommandButtonFlowLayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CtlCommandButtonFlowLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtlCommandButtonFlowLayoutPanel.Location = New System.Drawing.Point(3, 197)
        Me.CtlCommandButtonFlowLayoutPanel.Name = "CtlCommandButtonFlowLayoutPanel"
        Me.CtlCommandButtonFlowLayoutPanel.Size = New System.Drawing.Size(294, 1)
        Me.CtlCommandButtonFlowLayoutPanel.TabIndex = 4
        '
        'GraphWizardStepControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CtlMainTableLayoutPanel)
        Me.Name = "GraphWizardStepControl"
        Me.Size = New System.Drawing.Size(300, 200)
        Me.CtlMainTableLayoutPanel.ResumeLayout(False)
        Me.CtlMainTableLayoutPanel.PerformLayout()
        Me.CtlToolbarFlowLayoutPanel.ResumeLayout(False)
        Me.CtlToolbarFlowLayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CtlMainTableLayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CtlGraphViewer As Microsoft.Msagl.GraphViewerGdi.GViewer
    Friend WithEvents CtlDescription As System.Windows.Forms.TextBox
    Friend WithEvents CtlToolbarFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents CtlScaleToHeight As System.Windows.Forms.Button
    Friend WithEvents CtlScaleToWidth As System.Windows.Forms.Button
    Friend WithEvents CtlZoomIn As System.Windows.Forms.Button
    Friend WithEvents CtlZoomOut As System.Windows.Forms.Button
    Friend WithEvents CtlCopy As System.Windows.Forms.Button
    Friend WithEvents CtlLegendLabel As System.Windows.Forms.Label
    Friend WithEvents CtlCommandButtonFlowLayoutPanel As FlowLayoutPanel
    Friend WithEvents CtlToolTip As ToolTip
End Class
