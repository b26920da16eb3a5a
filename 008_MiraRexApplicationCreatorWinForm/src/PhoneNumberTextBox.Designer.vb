<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PhoneNumberTextBox
  Inherits MiraRex.WinForms.Controls.ReferenceBox

  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then components.Dispose()
    MyBase.Dispose(disposing)
  End Sub

  'Wird vom Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Designer erforderlich
  'Kann mit dem Designer modifiziert werden.  Nicht mit dem Code-Editor bearbeiten.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PhoneNumberTextBox))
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
    Me.cBrowse.Font = New System.Drawing.Font("Webdings", 11.0!)
    Me.cBrowse.Text = "Å"
    Me.cToolTip.SetToolTip(Me.cBrowse, "Telefonnummer anrufen")
    '
    'CDataTextBox
    '
    Me.CDataTextBox.DatabaseValue = resources.GetObject("CDataTextBox.DatabaseValue")
    Me.CDataTextBox.Dock = System.Windows.Forms.DockStyle.Fill
    Me.CDataTextBox.Field = Nothing
    Me.CDataTextBox.Location = New System.Drawing.Point(0, 0)
    Me.CDataTextBox.Name = "CDataTextBox"
    Me.CDataTextBox.NoEdit = False
    Me.CDataTextBox.Size = New System.Drawing.Size(192, 20)
    Me.CDataTextBox.TabIndex = 0
    Me.CDataTextBox.TooltipText = ""
    '
    'PhoneNumberTextBox
    '
    Me.BrowseEnabled = False
    Me.BrowseSymbol = MiraRex.WinForms.Controls.ReferenceBox.BrowseSymbolStyle.Phone
    Me.Name = "PhoneNumberTextBox"
    Me.SearchEnabled = False
    Me.SearchVisible = False
    Me.cPanel.ResumeLayout(False)
    Me.cPanel.PerformLayout()
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents CDataTextBox As MiraRex.ApplicationCreator.WinForms.DataControls.DataTextBox

End Class
