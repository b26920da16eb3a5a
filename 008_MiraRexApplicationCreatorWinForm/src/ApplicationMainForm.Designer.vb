Partial Class ApplicationMainForm
  Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (Me.components Is Nothing) Then
        Me.components.Dispose()
        If myRefreshReportingServicesTask IsNot Nothing Then
          Try
            myRefreshReportingServicesTask.Dispose()
          Catch
          Finally
            myRefreshReportingServicesTask = Nothing
          End Try
        End If
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  Protected WithEvents MenuItemFile As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemQuit As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemEdit As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemCopy As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemCut As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemPaste As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemTools As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemWindows As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemCascade As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemHelp As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemInfo As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemTileVertical As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemTileHorizontal As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemArrangeIcons As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemView As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemReload As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemSave As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents myMenuStrip As System.Windows.Forms.MenuStrip
  Protected WithEvents MenuItemDeleteRow As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemPersistAppearance As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemCloseAll As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemClose As System.Windows.Forms.ToolStripMenuItem
  Protected WithEvents MenuItemReports As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuItemDataExplorer As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuItemMergeRow As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuItemOpenInformationalWebsite As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents MenuItem1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents MenuItem2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents CDataExplorer As DataExplorer
  Friend WithEvents CDataExplorerSplitter As System.Windows.Forms.Splitter
  Friend WithEvents MenuItemTaskPane As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents CMdiManagerToolStrip As MiraRex.WinForms.Controls.MdiManagerToolStrip
  Friend WithEvents CReportingServicesRefreshTimer As System.Windows.Forms.Timer
  Friend WithEvents MenuItemDuplicateRow As System.Windows.Forms.ToolStripMenuItem

  ' NOTE: The following procedure is required by the Windows Form Designer
  ' It can be modified using the Windows Form Designer. 
  ' Do not modify it using the code editor.
  <DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Me.myMenuStrip = New System.Windows.Forms.MenuStrip()
    Me.MenuItemFile = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemSave = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemClose = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemCloseAll = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemQuit = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemEdit = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemCut = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemCopy = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemPaste = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItem1 = New System.Windows.Forms.ToolStripSeparator()
    Me.MenuItemDeleteRow = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemDuplicateRow = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemMergeRow = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemView = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemReload = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemDataExplorer = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemTaskPane = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemTools = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemReports = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemWindows = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemTileHorizontal = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemTileVertical = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemCascade = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemArrangeIcons = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItem2 = New System.Windows.Forms.ToolStripSeparator()
    Me.MenuItemPersistAppearance = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemHelp = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemOpenInformationalWebsite = New System.Windows.Forms.ToolStripMenuItem()
    Me.MenuItemInfo = New System.Windows.Forms.ToolStripMenuItem()
    Me.CDataExplorer = New MiraRex.ApplicationCreator.WinForms.DataExplorer()
    Me.CDataExplorerSplitter = New System.Windows.Forms.Splitter()
    Me.CMdiManagerToolStrip = New MiraRex.WinForms.Controls.MdiManagerToolStrip()
    Me.CReportingServicesRefreshTimer = New System.Windows.Forms.Timer(Me.components)
    Me.myMenuStrip.SuspendLayout()
    Me.SuspendLayout()
    '
    'myMenuStrip
    '
    Me.myMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemFile, Me.MenuItemEdit, Me.MenuItemView, Me.MenuItemTools, Me.MenuItemReports, Me.MenuItemWindows, Me.MenuItemHelp})
    Me.myMenuStrip.Location = New System.Drawing.Point(0, 0)
    Me.myMenuStrip.MdiWindowListItem = Me.MenuItemWindows
    Me.myMenuStrip.Name = "myMenuStrip"
    Me.myMenuStrip.Size = New System.Drawing.Size(648, 24)
    Me.myMenuStrip.TabIndex = 0
    '
    'MenuItemFile
    '
    Me.MenuItemFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemSave, Me.MenuItemClose, Me.MenuItemCloseAll, Me.MenuItemQuit})
    Me.MenuItemFile.MergeIndex = 0
    Me.MenuItemFile.Name = "MenuItemFile"
    Me.MenuItemFile.Size = New System.Drawing.Size(46, 20)
    Me.MenuItemFile.Text = "Datei"
    '
    'MenuItemSave
    '
    Me.MenuItemSave.MergeIndex = 0
    Me.MenuItemSave.Name = "MenuItemSave"
    Me.MenuItemSave.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
    Me.MenuItemSave.Size = New System.Drawing.Size(166, 22)
    Me.MenuItemSave.Text = "Speichern"
    '
    'MenuItemClose
    '
    Me.MenuItemClose.MergeIndex = 1
    Me.MenuItemClose.Name = "MenuItemClose"
    Me.MenuItemClose.Size = New System.Drawing.Size(166, 22)
    Me.MenuItemClose.Text = "Schließen"
    '
    'MenuItemCloseAll
    '
    Me.MenuItemCloseAll.MergeIndex = 2
    Me.MenuItemCloseAll.Name = "MenuItemCloseAll"
    Me.MenuItemCloseAll.Size = New System.Drawing.Size(166, 22)
    Me.MenuItemCloseAll.Text = "Alles schließen"
    '
    'MenuItemQuit
    '
    Me.MenuItemQuit.MergeIndex = 3
    Me.MenuItemQuit.Name = "MenuItemQuit"
    Me.MenuItemQuit.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F4), System.Windows.Forms.Keys)
    Me.MenuItemQuit.Size = New System.Drawing.Size(166, 22)
    Me.MenuItemQuit.Text = "Beenden"
    '
    'MenuItemEdit
    '
    Me.MenuItemEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemCut, Me.MenuItemCopy, Me.MenuItemPaste, Me.MenuItem1, Me.MenuItemDeleteRow, Me.MenuItemDuplicateRow, Me.MenuItemMergeRow})
    Me.MenuItemEdit.MergeIndex = 1
    Me.MenuItemEdit.Name = "MenuItemEdit"
    Me.MenuItemEdit.Size = New System.Drawing.Size(75, 20)
    Me.MenuItemEdit.Text = "Bearbeiten"
    '
    'MenuItemCut
    '
    Me.MenuItemCut.MergeIndex = 0
    Me.MenuItemCut.Name = "MenuItemCut"
    Me.MenuItemCut.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
    Me.MenuItemCut.Size = New System.Drawing.Size(230, 22)
    Me.MenuItemCut.Text = "Ausschneiden"
    '
    'MenuItemCopy
    '
    Me.MenuItemCopy.MergeIndex = 1
    Me.MenuItemCopy.Name = "MenuItemCopy"
    Me.MenuItemCopy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
    Me.MenuItemCopy.Size = New System.Drawing.Size(230, 22)
    Me.MenuItemCopy.Text = "Kopieren"
    '
    'MenuItemPaste
    '
    Me.MenuItemPaste.MergeIndex = 2
    Me.MenuItemPaste.Name = "MenuItemPaste"
    Me.MenuItemPaste.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
    Me.MenuItemPaste.Size = New System.Drawing.Size(230, 22)
    Me.MenuItemPaste.Text = "Einfügen"
    '
    'MenuItem1
    '
    Me.MenuItem1.MergeIndex = 3
    Me.MenuItem1.Name = "MenuItem1"
    Me.MenuItem1.Size = New System.Drawing.Size(227, 6)
    '
    'MenuItemDeleteRow
    '
    Me.MenuItemDeleteRow.MergeIndex = 4
    Me.MenuItemDeleteRow.Name = "MenuItemDeleteRow"
    Me.MenuItemDeleteRow.Size = New System.Drawing.Size(230, 22)
    Me.MenuItemDeleteRow.Text = "Datensatz löschen"
    '
    'MenuItemDuplicateRow
    '
    Me.MenuItemDuplicateRow.MergeIndex = 5
    Me.MenuItemDuplicateRow.Name = "MenuItemDuplicateRow"
    Me.MenuItemDuplicateRow.Size = New System.Drawing.Size(230, 22)
    Me.MenuItemDuplicateRow.Text = "Datensatz duplizieren..."
    '
    'MenuItemMergeRow
    '
    Me.MenuItemMergeRow.MergeIndex = 6
    Me.MenuItemMergeRow.Name = "MenuItemMergeRow"
    Me.MenuItemMergeRow.Size = New System.Drawing.Size(230, 22)
    Me.MenuItemMergeRow.Text = "Datensatz zusammenführen..."
    '
    'MenuItemView
    '
    Me.MenuItemView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemReload, Me.MenuItemDataExplorer, Me.MenuItemTaskPane})
    Me.MenuItemView.MergeIndex = 2
    Me.MenuItemView.Name = "MenuItemView"
    Me.MenuItemView.Size = New System.Drawing.Size(59, 20)
    Me.MenuItemView.Text = "Ansicht"
    '
    'MenuItemReload
    '
    Me.MenuItemReload.MergeIndex = 0
    Me.MenuItemReload.Name = "MenuItemReload"
    Me.MenuItemReload.ShortcutKeys = System.Windows.Forms.Keys.F9
    Me.MenuItemReload.Size = New System.Drawing.Size(161, 22)
    Me.MenuItemReload.Text = "Aktualisieren"
    '
    'MenuItemDataExplorer
    '
    Me.MenuItemDataExplorer.MergeIndex = 1
    Me.MenuItemDataExplorer.Name = "MenuItemDataExplorer"
    Me.MenuItemDataExplorer.Size = New System.Drawing.Size(161, 22)
    Me.MenuItemDataExplorer.Text = "Übersichtsleiste"
    '
    'MenuItemTaskPane
    '
    Me.MenuItemTaskPane.Name = "MenuItemTaskPane"
    Me.MenuItemTaskPane.ShortcutKeys = System.Windows.Forms.Keys.F12
    Me.MenuItemTaskPane.Size = New System.Drawing.Size(161, 22)
    Me.MenuItemTaskPane.Text = "Aufgaben"
    '
    'MenuItemTools
    '
    Me.MenuItemTools.MergeIndex = 3
    Me.MenuItemTools.Name = "MenuItemTools"
    Me.MenuItemTools.Size = New System.Drawing.Size(50, 20)
    Me.MenuItemTools.Text = "Extras"
    Me.MenuItemTools.Visible = False
    '
    'MenuItemReports
    '
    Me.MenuItemReports.MergeIndex = 4
    Me.MenuItemReports.Name = "MenuItemReports"
    Me.MenuItemReports.Size = New System.Drawing.Size(62, 20)
    Me.MenuItemReports.Text = "Berichte"
    Me.MenuItemReports.Visible = False
    '
    'MenuItemWindows
    '
    Me.MenuItemWindows.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemTileHorizontal, Me.MenuItemTileVertical, Me.MenuItemCascade, Me.MenuItemArrangeIcons, Me.MenuItem2, Me.MenuItemPersistAppearance})
    Me.MenuItemWindows.MergeIndex = 5
    Me.MenuItemWindows.Name = "MenuItemWindows"
    Me.MenuItemWindows.Size = New System.Drawing.Size(57, 20)
    Me.MenuItemWindows.Text = "Fenster"
    '
    'MenuItemTileHorizontal
    '
    Me.MenuItemTileHorizontal.MergeIndex = 0
    Me.MenuItemTileHorizontal.Name = "MenuItemTileHorizontal"
    Me.MenuItemTileHorizontal.Size = New System.Drawing.Size(174, 22)
    Me.MenuItemTileHorizontal.Text = "Untereinander"
    '
    'MenuItemTileVertical
    '
    Me.MenuItemTileVertical.MergeIndex = 1
    Me.MenuItemTileVertical.Name = "MenuItemTileVertical"
    Me.MenuItemTileVertical.Size = New System.Drawing.Size(174, 22)
    Me.MenuItemTileVertical.Text = "Nebeneinander"
    '
    'MenuItemCascade
    '
    Me.MenuItemCascade.MergeIndex = 2
    Me.MenuItemCascade.Name = "MenuItemCascade"
    Me.MenuItemCascade.Size = New System.Drawing.Size(174, 22)
    Me.MenuItemCascade.Text = "Überlappend"
    '
    'MenuItemArrangeIcons
    '
    Me.MenuItemArrangeIcons.MergeIndex = 3
    Me.MenuItemArrangeIcons.Name = "MenuItemArrangeIcons"
    Me.MenuItemArrangeIcons.Size = New System.Drawing.Size(174, 22)
    Me.MenuItemArrangeIcons.Text = "Symbole anordnen"
    '
    'MenuItem2
    '
    Me.MenuItem2.MergeIndex = 4
    Me.MenuItem2.Name = "MenuItem2"
    Me.MenuItem2.Size = New System.Drawing.Size(171, 6)
    '
    'MenuItemPersistAppearance
    '
    Me.MenuItemPersistAppearance.MergeIndex = 5
    Me.MenuItemPersistAppearance.Name = "MenuItemPersistAppearance"
    Me.MenuItemPersistAppearance.Size = New System.Drawing.Size(174, 22)
    Me.MenuItemPersistAppearance.Text = "Layout merken"
    '
    'MenuItemHelp
    '
    Me.MenuItemHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MenuItemOpenInformationalWebsite, Me.MenuItemInfo})
    Me.MenuItemHelp.MergeIndex = 6
    Me.MenuItemHelp.Name = "MenuItemHelp"
    Me.MenuItemHelp.Size = New System.Drawing.Size(24, 20)
    Me.MenuItemHelp.Text = "?"
    '
    'MenuItemOpenInformationalWebsite
    '
    Me.MenuItemOpenInformationalWebsite.MergeIndex = 0
    Me.MenuItemOpenInformationalWebsite.Name = "MenuItemOpenInformationalWebsite"
    Me.MenuItemOpenInformationalWebsite.Size = New System.Drawing.Size(118, 22)
    Me.MenuItemOpenInformationalWebsite.Text = "Online..."
    Me.MenuItemOpenInformationalWebsite.Visible = False
    '
    'MenuItemInfo
    '
    Me.MenuItemInfo.MergeIndex = 1
    Me.MenuItemInfo.Name = "MenuItemInfo"
    Me.MenuItemInfo.Size = New System.Drawing.Size(118, 22)
    Me.MenuItemInfo.Text = "Info..."
    '
    'CDataExplorer
    '
    Me.CDataExplorer.ApplicationIcon = Nothing
    Me.CDataExplorer.AutoMaximize = False
    Me.CDataExplorer.Dock = System.Windows.Forms.DockStyle.Left
    Me.CDataExplorer.Location = New System.Drawing.Point(0, 24)
    Me.CDataExplorer.Name = "CDataExplorer"
    Me.CDataExplorer.Service = Nothing
    Me.CDataExplorer.Size = New System.Drawing.Size(227, 414)
    Me.CDataExplorer.TabIndex = 2
    '
    'CDataExplorerSplitter
    '
    Me.CDataExplorerSplitter.Location = New System.Drawing.Point(227, 24)
    Me.CDataExplorerSplitter.Name = "CDataExplorerSplitter"
    Me.CDataExplorerSplitter.Size = New System.Drawing.Size(3, 414)
    Me.CDataExplorerSplitter.TabIndex = 3
    Me.CDataExplorerSplitter.TabStop = False
    '
    'CMdiManagerToolStrip
    '
    Me.CMdiManagerToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.CMdiManagerToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
    Me.CMdiManagerToolStrip.Location = New System.Drawing.Point(0, 24)
    Me.CMdiManagerToolStrip.ManagedMdiParent = Nothing
    Me.CMdiManagerToolStrip.Name = "CMdiManagerToolStrip"
    Me.CMdiManagerToolStrip.Size = New System.Drawing.Size(648, 0)
    Me.CMdiManagerToolStrip.TabIndex = 5
    Me.CMdiManagerToolStrip.Text = "CMdiManagerToolStrip"
    '
    'CReportingServicesRefreshTimer
    '
    Me.CReportingServicesRefreshTimer.Interval = 3600000
    Me.CReportingServicesRefreshTimer.Enabled = False
    '
    'ApplicationMainForm
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(648, 438)
    Me.Controls.Add(Me.CDataExplorerSplitter)
    Me.Controls.Add(Me.CDataExplorer)
    Me.Controls.Add(Me.CMdiManagerToolStrip)
    Me.Controls.Add(Me.myMenuStrip)
    Me.IsMdiContainer = True
    Me.MainMenuStrip = Me.myMenuStrip
    Me.Name = "ApplicationMainForm"
    Me.Text = "DatabaseMainForm"
    Me.myMenuStrip.ResumeLayout(False)
    Me.myMenuStrip.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
