<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class AdHocAnalysisQueryExecutionForm
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AdHocAnalysisQueryExecutionForm))
        Me.CReload = New System.Windows.Forms.Button()
        Me.CCopy = New System.Windows.Forms.Button()
        Me.CLiveLink = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.CAdHocAnalysisQueryExecutionControl = New MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CReload
        '
        Me.CReload.AutoSize = True
        Me.CReload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CReload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CReload.Location = New System.Drawing.Point(3, 3)
        Me.CReload.Name = "CReload"
        Me.CReload.Size = New System.Drawing.Size(120, 40)
        Me.CReload.TabIndex = 0
        Me.CReload.Text = "Aktualisieren"
        Me.CReload.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CReload.UseVisualStyleBackColor = True
        '
        'CCopy
        '
        Me.CCopy.AutoSize = True
        Me.CCopy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CCopy.Enabled = False
        Me.CCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CCopy.Location = New System.Drawing.Point(134, 3)
        Me.CCopy.Name = "CCopy"
        Me.CCopy.Size = New System.Drawing.Size(120, 40)
        Me.CCopy.TabIndex = 1
        Me.CCopy.Text = "Kopieren"
        Me.CCopy.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CCopy.UseVisualStyleBackColor = True
        '
        'CLiveLink
        '
        Me.CLiveLink.AutoSize = True
        Me.CLiveLink.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CLiveLink.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CLiveLink.Location = New System.Drawing.Point(260, 3)
        Me.CLiveLink.Name = "CLiveLink"
        Me.CLiveLink.Size = New System.Drawing.Size(120, 40)
        Me.CLiveLink.TabIndex = 2
        Me.CLiveLink.Text = "Live-Verknüpfung..."
        Me.CLiveLink.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CLiveLink.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.CAdHocAnalysisQueryExecutionControl, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(784, 441)
        Me.TableLayoutPanel1.TabIndex = 4
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Controls.Add(Me.CReload)
        Me.FlowLayoutPanel1.Controls.Add(Me.CCopy)
        Me.FlowLayoutPanel1.Controls.Add(Me.CLiveLink)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 378)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(778, 60)
        Me.FlowLayoutPanel1.TabIndex = 1
        '
        'CAdHocAnalysisQueryExecutionControl
        '
        Me.CAdHocAnalysisQueryExecutionControl.AllowCustomPrecedingOrderByExpression = False
        Me.CAdHocAnalysisQueryExecutionControl.ColumnAutoSizeStyle = MiraRex.ApplicationCreator.WinForms.AdHocAnalysisQueryExecutionControl.AutoSizeStyle.UserDefined
        Me.CAdHocAnalysisQueryExecutionControl.DisplayMaxRowsSettings = True
        Me.CAdHocAnalysisQueryExecutionControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CAdHocAnalysisQueryExecutionControl.EnableBrowsing = True
        Me.CAdHocAnalysisQueryExecutionControl.EnableContextMenus = False
        Me.CAdHocAnalysisQueryExecutionControl.KeepUnformattedData = False
        Me.CAdHocAnalysisQueryExecutionControl.Location = New System.Drawing.Point(2, 2)
        Me.CAdHocAnalysisQueryExecutionControl.Margin = New System.Windows.Forms.Padding(2)
        Me.CAdHocAnalysisQueryExecutionControl.Name = "CAdHocAnalysisQueryExecutionControl"
        Me.CAdHocAnalysisQueryExecutionControl.QueryDefinition = Nothing
        Me.CAdHocAnalysisQueryExecutionControl.SelectFullRowDefaultContextMenuField = Nothing
        Me.CAdHocAnalysisQueryExecutionControl.SelectFullRowsOnly = False
        Me.CAdHocAnalysisQueryExecutionControl.Size = New System.Drawing.Size(780, 371)
        Me.CAdHocAnalysisQueryExecutionControl.TabIndex = 0
        '
        'AdHocAnalysisQueryExecutionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 441)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AdHocAnalysisQueryExecutionForm"
        Me.Text = "Ad-hoc-Abfrage - Ausführung"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CAdHocAnalysisQueryExecutionControl As AdHocAnalysisQueryExecutionControl
    Friend WithEvents CReload As System.Windows.Forms.Button
    Friend WithEvents CCopy As System.Windows.Forms.Button
    Friend WithEvents CLiveLink As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel

End Class
