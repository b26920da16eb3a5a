Partial Class TableEditor

  'UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer

  Friend WithEvents cRowNavigator As MiraRex.ApplicationCreator.WinForms.TableEditorRowNavigator
  Friend WithEvents cRowSequenceList As MiraRex.ApplicationCreator.WinForms.RowSequenceList
  Friend WithEvents cSplitter As System.Windows.Forms.Splitter
  Friend WithEvents cMainPanel As System.Windows.Forms.Panel

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.cRowNavigator = New MiraRex.ApplicationCreator.WinForms.TableEditorRowNavigator
    Me.cRowSequenceList = New MiraRex.ApplicationCreator.WinForms.RowSequenceList
    Me.cSplitter = New System.Windows.Forms.Splitter
    Me.cMainPanel = New System.Windows.Forms.Panel
    Me.SuspendLayout()
    '
    'cRowNavigator
    '
    Me.cRowNavigator.BackColor = System.Drawing.SystemColors.Control
    Me.cRowNavigator.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.cRowNavigator.EnableDelete = False
    Me.cRowNavigator.EnableFind = False
    Me.cRowNavigator.EnableNew = False
    Me.cRowNavigator.Location = New System.Drawing.Point(0, 152)
    Me.cRowNavigator.Name = "cRowNavigator"
    Me.cRowNavigator.RowCount = 0
    Me.cRowNavigator.RowNumber = -1
    Me.cRowNavigator.Size = New System.Drawing.Size(576, 24)
    Me.cRowNavigator.TabIndex = 0
    Me.cRowNavigator.TabStop = False
    '
    'cRowSequenceList
    '
    Me.cRowSequenceList.BackColor = System.Drawing.SystemColors.InactiveCaption
    Me.cRowSequenceList.Dock = System.Windows.Forms.DockStyle.Left
    Me.cRowSequenceList.InsertItemEnabled = False
    Me.cRowSequenceList.Location = New System.Drawing.Point(0, 0)
    Me.cRowSequenceList.Name = "cRowSequenceList"
    Me.cRowSequenceList.SelectedIndex = -1
    Me.cRowSequenceList.SequencingEnabled = True
    Me.cRowSequenceList.Size = New System.Drawing.Size(176, 152)
    Me.cRowSequenceList.TabIndex = 1
    Me.cRowSequenceList.TabStop = False
    '
    'cSplitter
    '
    Me.cSplitter.BackColor = System.Drawing.SystemColors.Control
    Me.cSplitter.Location = New System.Drawing.Point(176, 0)
    Me.cSplitter.Name = "cSplitter"
    Me.cSplitter.Size = New System.Drawing.Size(3, 152)
    Me.cSplitter.TabIndex = 2
    Me.cSplitter.TabStop = False
    '
    'cMainPanel
    '
    Me.cMainPanel.AutoScroll = True
    Me.cMainPanel.Dock = System.Windows.Forms.DockStyle.Fill
    Me.cMainPanel.Location = New System.Drawing.Point(179, 0)
    Me.cMainPanel.Name = "cMainPanel"
    Me.cMainPanel.Size = New System.Drawing.Size(397, 152)
    Me.cMainPanel.TabIndex = 3
    '
    'TableEditor
    '
    Me.Controls.Add(Me.cMainPanel)
    Me.Controls.Add(Me.cSplitter)
    Me.Controls.Add(Me.cRowSequenceList)
    Me.Controls.Add(Me.cRowNavigator)
    Me.Name = "DataFormEditor"
    Me.Size = New System.Drawing.Size(576, 176)
    Me.ResumeLayout(False)

  End Sub

End Class
