<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UriTextBox
    Inherits Global.MiraRex.WinForms.Controls.ReferenceBox

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UriTextBox))
		Me.CDataTextBox = New MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox
		Me.cPanel.SuspendLayout()
		Me.SuspendLayout()
		'
		'cSearch
		'
		Me.cSearch.Location = New System.Drawing.Point(192, 0)
		'
		'cPanel
		'
		Me.cPanel.Controls.Add(Me.CDataTextBox)
		Me.cPanel.Size = New System.Drawing.Size(192, 24)
		'
		'cBrowse
		'
		Me.cBrowse.Font = New System.Drawing.Font("Webdings", 8.0!)
		Me.cBrowse.Text = "ü"
		Me.cToolTip.SetToolTip(Me.cBrowse, "Aufrufen")
		'
		'CDataTextBox
		'
		Me.CDataTextBox.DatabaseValue = resources.GetObject("CDataTextBox.DatabaseValue")
		Me.CDataTextBox.Dock = System.Windows.Forms.DockStyle.Fill
		Me.CDataTextBox.Field = Nothing
		Me.CDataTextBox.Location = New System.Drawing.Point(0, 0)
		Me.CDataTextBox.Name = "CDataTextBox"
		Me.CDataTextBox.NoEdit = False
		Me.CDataTextBox.Size = New System.Drawing.Size(192, 22)
		Me.CDataTextBox.TabIndex = 0
		'
		'UriTextBox
		'
		Me.BrowseEnabled = False
		Me.BrowseSymbol = Global.MiraRex.WinForms.Controls.ReferenceBox.BrowseSymbolStyle.Uri
		Me.Name = "UriTextBox"
		Me.SearchEnabled = False
		Me.SearchVisible = False
		Me.cPanel.ResumeLayout(False)
		Me.cPanel.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents CDataTextBox As DataControls.DataTextBox
End Class
