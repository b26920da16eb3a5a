Partial Class MainForm
    Inherits MiraRex.WinForms.StandardForms.VisualStyleForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            If Not myStore Is Nothing Then
                myStore.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuFile As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemOpen As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSave As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemQuit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuView As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemRefresh As System.Windows.Forms.MenuItem
    Friend WithEvents MenuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemInfo As System.Windows.Forms.MenuItem
    Friend WithEvents OpenDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents MenuItemOpenInformationalWebsite As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemClose As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuItemOpen = New System.Windows.Forms.MenuItem
        Me.MenuItemSave = New System.Windows.Forms.MenuItem
        Me.MenuItemSaveAs = New System.Windows.Forms.MenuItem
        Me.MenuItemClose = New System.Windows.Forms.MenuItem
        Me.MenuItemQuit = New System.Windows.Forms.MenuItem
        Me.MenuView = New System.Windows.Forms.MenuItem
        Me.MenuItemRefresh = New System.Windows.Forms.MenuItem
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.MenuItemOpenInformationalWebsite = New System.Windows.Forms.MenuItem
        Me.MenuItemInfo = New System.Windows.Forms.MenuItem
        Me.OpenDialog = New System.Windows.Forms.OpenFileDialog
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuView, Me.MenuHelp})
        '
        'MenuFile
        '
        Me.MenuFile.Index = 0
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemOpen, Me.MenuItemSave, Me.MenuItemSaveAs, Me.MenuItemClose, Me.MenuItemQuit})
        Me.MenuFile.Text = "&Datei"
        '
        'MenuItemOpen
        '
        Me.MenuItemOpen.Index = 0
        Me.MenuItemOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.MenuItemOpen.Text = "&Öffnen..."
        '
        'MenuItemSave
        '
        Me.MenuItemSave.Enabled = False
        Me.MenuItemSave.Index = 1
        Me.MenuItemSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.MenuItemSave.Text = "&Speichern"
        '
        'MenuItemSaveAs
        '
        Me.MenuItemSaveAs.Enabled = False
        Me.MenuItemSaveAs.Index = 2
        Me.MenuItemSaveAs.Text = "Speichern &unter..."
        '
        'MenuItemClose
        '
        Me.MenuItemClose.Enabled = False
        Me.MenuItemClose.Index = 3
        Me.MenuItemClose.Text = "Sch&ließen"
        '
        'MenuItemQuit
        '
        Me.MenuItemQuit.Index = 4
        Me.MenuItemQuit.Shortcut = System.Windows.Forms.Shortcut.AltF4
        Me.MenuItemQuit.Text = "&Beenden"
        '
        'MenuView
        '
        Me.MenuView.Index = 1
        Me.MenuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemRefresh})
        Me.MenuView.Text = "&Ansicht"
        '
        'MenuItemRefresh
        '
        Me.MenuItemRefresh.Enabled = False
        Me.MenuItemRefresh.Index = 0
        Me.MenuItemRefresh.Shortcut = System.Windows.Forms.Shortcut.F9
        Me.MenuItemRefresh.Text = "&Aktualisieren"
        '
        'MenuHelp
        '
        Me.MenuHelp.Index = 2
        Me.MenuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemOpenInformationalWebsite, Me.MenuItemInfo})
        Me.MenuHelp.Text = "&?"
        '
        'MenuItemOpenInformationalWebsite
        '
        Me.MenuItemOpenInformationalWebsite.Index = 0
        Me.MenuItemOpenInformationalWebsite.Text = "&SF Buchungsplan und Budgetierung Online..."
        '
        'MenuItemInfo
        '
        Me.MenuItemInfo.Index = 1
        Me.MenuItemInfo.Text = "&Info..."
        '
        'OpenDialog
        '
        Me.OpenDialog.DefaultExt = "SFBPO"
        Me.OpenDialog.Filter = "Buchungsplan-Offline-Dateien|*.SFBPO|Alle Dateien|*.*"
        Me.OpenDialog.Title = "Offline-Datei öffnen"
        '
        'SaveDialog
        '
        Me.SaveDialog.DefaultExt = "SFBPO"
        Me.SaveDialog.Filter = "Buchungsplan-Offline-Dateien|*.SFBPO|Alle Dateien|*.*"
        Me.SaveDialog.Title = "Offline-Datei speichern"
        '
        'MainForm
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(752, 512)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "MainForm"
        Me.Text = DefaultWindowTitle
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

End Class
