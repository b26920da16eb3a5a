Partial Public Class FileNameBox
  Inherits ReferenceBox


  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer


  ''' <summary>Clean up any resources when we're done with them.</summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    'Override Dispose() to clean up the component list.
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If

    MyBase.Dispose(disposing)
  End Sub


  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.cOpenFileDialog = New System.Windows.Forms.OpenFileDialog()
    Me.cSaveFileDialog = New System.Windows.Forms.SaveFileDialog()
    Me.cFileName = New MiraRex.WinForms.Controls.TextBoxExtended()
    Me.cFolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
    Me.cPanel.SuspendLayout()
    Me.SuspendLayout()
    '
    'cSearch
    '
    Me.cSearch.Font = New System.Drawing.Font("Wingdings", 9.0!)
    Me.cSearch.Text = "1"
    Me.cToolTip.SetToolTip(Me.cSearch, "Datei öffnen (Strg+O; Sie können auch eine Datei aus dem Explorer in dieses Feld " &
        "ziehen.)")
    '
    'cFileName
    '
    Me.cPanel.Controls.Add(Me.cFileName)
    Me.cToolTip.SetToolTip(Me.cBrowse, "Ordner im Explorer anzeigen (Strg+E)")
    Me.cFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.cFileName.Location = New System.Drawing.Point(0, 0)
    Me.cFileName.Name = "cFileName"
    Me.cFileName.Size = New System.Drawing.Size(168, 22)
    Me.cFileName.TabIndex = 0
    '
    'FileNameBox
    '
    Me.AllowDrop = True
    Me.Name = "FileNameBox"
    Me.SearchSymbol = MiraRex.WinForms.Controls.ReferenceBox.SearchSymbolStyle.Open
    Me.cPanel.ResumeLayout(False)
    Me.cPanel.PerformLayout()
    Me.ResumeLayout(False)

  End Sub


  Private WithEvents cOpenFileDialog As Windows.Forms.OpenFileDialog
  Friend WithEvents cSaveFileDialog As Windows.Forms.SaveFileDialog
  Protected WithEvents cFileName As Windows.Forms.TextBox
  Friend WithEvents cFolderBrowserDialog As Windows.Forms.FolderBrowserDialog


End Class
