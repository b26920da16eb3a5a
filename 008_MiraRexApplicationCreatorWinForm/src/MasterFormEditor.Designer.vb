Imports MiraRex.WinForms.Controls


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MasterFormEditor
	Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

       'Form overrides dispose to clean up the component list.
       <System.Diagnostics.DebuggerNonUserCode()> _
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

       Friend WithEvents cMainPanel As System.Windows.Forms.Panel
	Protected WithEvents cRowMarker As RowMarker

       'NOTE: The following procedure is required by the Windows Form Designer
       'It can be modified using the Windows Form Designer.  
       'Do not modify it using the code editor.
       <System.Diagnostics.DebuggerStepThrough()> _
       Private Sub InitializeComponent()
           Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MasterFormEditor))
           Me.cRowMarker = New MiraRex.WinForms.Controls.RowMarker
           Me.cMainPanel = New System.Windows.Forms.Panel
           Me.SuspendLayout()
           '
           'cRowMarker
           '
           Me.cRowMarker.Dock = System.Windows.Forms.DockStyle.Left
           Me.cRowMarker.FormHasFocus = False
           Me.cRowMarker.Location = New System.Drawing.Point(0, 0)
           Me.cRowMarker.Name = "cRowMarker"
           Me.cRowMarker.Size = New System.Drawing.Size(20, 260)
           Me.cRowMarker.State = MiraRex.WinForms.Controls.RowMarker.RowMarkerState.Saved
           Me.cRowMarker.TabIndex = 0
           Me.cRowMarker.TabStop = False
           Me.cRowMarker.Text = "RowMarker1"
           '
           'cMainPanel
           '
           Me.cMainPanel.Dock = System.Windows.Forms.DockStyle.Fill
           Me.cMainPanel.Location = New System.Drawing.Point(20, 0)
           Me.cMainPanel.Name = "cMainPanel"
           Me.cMainPanel.Size = New System.Drawing.Size(364, 260)
           Me.cMainPanel.TabIndex = 1
           '
           'MasterFormEditor
           '
           Me.ClientSize = New System.Drawing.Size(384, 260)
           Me.Controls.Add(Me.cMainPanel)
           Me.Controls.Add(Me.cRowMarker)
           Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
           Me.KeyPreview = True
           Me.Name = "MasterFormEditor"
           Me.Text = "DatabaseMasterForm"
           Me.ResumeLayout(False)

       End Sub

End Class
