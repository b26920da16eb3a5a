' Serves as the main MDI window of a generated application. It builds its menus from the
' application description held by the ApplicationCompleter, sends menu commands to the active
' child window when that child implements IDataDocument, and keeps menu items enabled to match
' that child. The ApplicationCompleter must be set once before CompleteMenu runs and before the
' form closes, since both use it without a null check. A data explorer panel opens master forms
' for chosen rows and reuses one editor window, and an optional task pane window may also be open;
' each is tracked in a field that its window's close event resets to Nothing. A timer, enabled
' once the form is visible, starts a background task that loads report information, and the task
' field lets only one run at a time.
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.ApplicationCreator
Imports MiraRex.Utilities
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.Configuration

''' <summary>
''' Diese Form ist der Grundtyp für das Hauptfenster einer Anwendung, die mit
''' dem DatabaseExplorer erstellt wird.
''' </summary>
Public Class ApplicationMainForm
  Implements IDataDocumentHost

  Public Sub New()
    MyBase.New()
    Me.InitializeComponent()
    ' InitializeComponent creates the manager tool strip, so it can only be linked to this form as
    ' its MDI parent afterwards.
    Me.CMdiManagerToolStrip.ManagedMdiParent = Me
  End Sub 'New

  ''' <summary>
  ''' Holds the one editor window opened from the data explorer. WithEvents lets its Closed event
  ''' reset the field, which CDataExplorer_ShowRow relies on to decide whether to reuse the window.
  ''' </summary>
  Private WithEvents myDataExplorerForm As MasterFormEditor
  ''' <summary>
  ''' Set only once through the ApplicationCompleter property. Nothing until then.
  ''' </summary>
  Private myApplicationCompleter As ApplicationCompleter
  ''' <summary>
  ''' Captures the window title at the start of CompleteMenu and is the base for
  ''' DefaultTextIncludingArbitraryRestrictions.
  ''' </summary>
  Private myDefaultText As String

  ''' <summary>
  ''' Close and Close All need only a visible active child. The data commands also need that child
  ''' to be an IDataDocument, and each command asks the document through CommandAvailable. Runs on
  ''' child activation, when the File, Edit or View menu opens, after documents are closed, and when
  ''' a document calls RequeryAvailableCommands.
  ''' </summary>
  Private Sub EnableDataDocumentCommands()
    Me.MenuItemClose.Enabled =
        Me.ActiveMdiChild IsNot Nothing AndAlso
        Me.ActiveMdiChild.Visible
    Me.MenuItemCloseAll.Enabled = Me.MenuItemClose.Enabled
    If Me.ActiveMdiChild Is Nothing OrElse
        Not TypeOf Me.ActiveMdiChild Is IDataDocument OrElse
        Not Me.ActiveMdiChild.Visible Then

      Me.MenuItemSave.Enabled = False
      Me.MenuItemCut.Enabled = False
      Me.MenuItemCopy.Enabled = False
      Me.MenuItemPaste.Enabled = False
      Me.MenuItemDeleteRow.Enabled = False
      Me.MenuItemReload.Enabled = False
      Me.MenuItemDuplicateRow.Enabled = False
      Me.MenuItemMergeRow.Enabled = False
    ElseIf Me.ActiveMdiChild.Visible Then
      ' Reaching this branch already means the active child is a visible IDataDocument, so the
      ' cast cannot fail.
      With DirectCast(Me.ActiveMdiChild, IDataDocument)
        Me.MenuItemSave.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Save)
        Me.MenuItemCut.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Cut)
        Me.MenuItemCopy.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Copy)
        Me.MenuItemPaste.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Paste)
        Me.MenuItemDeleteRow.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Delete)
        Me.MenuItemReload.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Reload)
        Me.MenuItemDuplicateRow.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Duplicate)
        Me.MenuItemMergeRow.Enabled = .CommandAvailable(IDataDocument.DataDocumentCommand.Merge)
      End With
    End If
  End Sub

  ''' <summary>
  ''' Does nothing when there is no active child or when it is not an IDataDocument. askUserFirst is
  ''' passed through unchanged; among this form's menu handlers only Delete passes True.
  ''' </summary>
  Public Sub PerformDataDocumentCommand(ByVal command As IDataDocument.DataDocumentCommand, ByVal askUserFirst As Boolean)
    If Me.ActiveMdiChild IsNot Nothing AndAlso
        TypeOf Me.ActiveMdiChild Is IDataDocument Then

      DirectCast(Me.ActiveMdiChild, IDataDocument).
          PerformCommand(command, askUserFirst)

    End If
  End Sub

  ''' <summary>
  ''' Nothing while no task pane is open. Its FormClosed handler resets it, so the next
  ''' ShowTaskPaneWindow call creates a fresh window.
  ''' </summary>
  Private WithEvents myTaskPaneWindow As TaskPaneWindow


  ''' <summary>
  ''' Creates and shows the pane on the first call. Later calls bring the existing pane back from
  ''' the minimized state and activate it rather than opening a second one.
  ''' </summary>
  Private Sub ShowTaskPaneWindow()
    If Me.myTaskPaneWindow Is Nothing Then
      Me.myTaskPaneWindow = New TaskPaneWindow(Me.ApplicationCompleter)
      Me.myTaskPaneWindow.MdiParent = Me
      Me.myTaskPaneWindow.Show()
      ' Tiles only when the pane is the sole MDI child and has no saved appearance, so a stored
      ' placement is left untouched.
      If Me.MdiChildren.Length = 1 AndAlso
          Not Me.myTaskPaneWindow.IsPersistedAppearanceAvailable Then

        Me.CMdiManagerToolStrip.RefreshItems()
        Me.LayoutMdi(MdiLayout.TileHorizontal)
      End If
    Else
      If Me.myTaskPaneWindow.WindowState = FormWindowState.Minimized Then
        Me.myTaskPaneWindow.WindowState = FormWindowState.Normal
      End If
      Me.myTaskPaneWindow.Activate()
    End If
  End Sub

  Private Sub AutoShowTaskPaneWindow()
    ' DirectCast needs the stored value to be a boxed Boolean; any other type throws
    ' InvalidCastException.
    Dim autoShow = DirectCast(ConfigurationManager.Item("AutoShowTaskPaneOnStartup", OptionScope.Local, True), Boolean)
    If autoShow Then
      Me.ShowTaskPaneWindow()
    End If
  End Sub


  ''' <summary>
  ''' Non-Nothing from the moment a refresh task is created until its continuation clears it.
  ''' RefreshReportingServices uses this to start at most one task at a time.
  ''' </summary>
  Private myRefreshReportingServicesTask As Task

  ''' <summary>
  ''' Starts a refresh only when no task is pending, the reporting options are both defined and set,
  ''' and at least one procedure has Report usage. Only the first such procedure is passed to
  ''' FromReportProcedure, and its result is not kept. Exceptions are logged inside the task, so the
  ''' task itself completes normally.
  ''' </summary>
  Private Sub RefreshReportingServices()
    If Me.myRefreshReportingServicesTask Is Nothing AndAlso
        Me.ApplicationCompleter.ApplicationDescription.AreReportingServicesOptionsDefined AndAlso
        Me.ApplicationCompleter.ApplicationDescription.AreReportingServicesOptionsSet Then

      ' FirstOrDefault yields Nothing when no procedure has Report usage, and then no task is
      ' created.
      Dim reportProcedure =
          Me.ApplicationCompleter.ApplicationDescription.Database.Procedures.
          Where(Function(procedure) procedure.Usage = ProcedureUsage.Report).FirstOrDefault()

      If reportProcedure IsNot Nothing Then
        Me.myRefreshReportingServicesTask =
            New Task(Sub()
                       Try
                         Reporting.ReportInformation.FromReportProcedure(reportProcedure)
                       Catch ex As Exception
                         Logging.Log(ex)
                       End Try

                     End Sub)

        ' Registered before Start so it runs once the task ends. It disposes the task and, in
        ' Finally, clears the field even when Dispose throws, which lets a later timer tick start
        ' a new refresh.
        Me.myRefreshReportingServicesTask.ContinueWith(
            Sub(t)

              Try
                Me.myRefreshReportingServicesTask.Dispose()
              Catch

              Finally
                Me.myRefreshReportingServicesTask = Nothing
              End Try

            End Sub)
        ' A task built with New does not run until Start is called.
        Me.myRefreshReportingServicesTask.Start()
      End If
    End If
  End Sub

  Protected Overrides ReadOnly Property PersistedAppearanceKey() As String
    Get
      ' Prefixing the product name gives each generated application its own stored main-window
      ' appearance.
      Return System.Windows.Forms.Application.ProductName & "ApplicationMainFormAppearance"
    End Get
  End Property

  ''' <summary>
  ''' Scales the menu and manager strips, then restores the explorer layout. With a completer set,
  ''' it either shows the task pane automatically or hides its menu item when the pane is disabled,
  ''' and then offers the data change request overview and reminders. The first reporting refresh
  ''' starts here; later ones come from the timer.
  ''' </summary>
  Private Sub ApplicationMainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    VisualStyleForm.ScaleControlToScaleFactor(Me.myMenuStrip)
    VisualStyleForm.ScaleControlToScaleFactor(Me.CMdiManagerToolStrip)

    Me.CDataExplorer.RestoreAppearance()

    If Me.ApplicationCompleter IsNot Nothing Then
      If Me.ApplicationCompleter.ApplicationDescription.TaskPaneEnabled Then
        Me.AutoShowTaskPaneWindow()
      Else
        Me.MenuItemTaskPane.Visible = False
      End If
      Me.ApplicationCompleter.ShowDataChangeRequestOverviewFormIfAppropriate(True)
      Me.ApplicationCompleter.ShowReminderFormIfAppropriate()
    End If

    Me.RefreshReportingServices()

  End Sub

  Private Sub ApplicationMainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

    ' Asks only when no earlier handler has cancelled and the ask-before-quit option is on.
    ' Choosing Cancel keeps the window open.
    If Not e.Cancel AndAlso Me.myApplicationCompleter.GetAskBeforeQuitOption() Then

      e.Cancel =
          MessageBox.Show("Möchten Sie " & Me.myApplicationCompleter.ApplicationDescription.Name & " beenden?",
          Me.myApplicationCompleter.ApplicationDescription.Name,
          MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) =
          Windows.Forms.DialogResult.Cancel

    End If
  End Sub

  ''' <summary>
  ''' Counterpart to Load: stops the shortcut search and saves the explorer appearance that Load
  ''' restored.
  ''' </summary>
  Private Sub ApplicationMainForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    ShortcutGenerator.AbortFindingMenuShortcuts()
    Me.CDataExplorer.PersistAppearance()
  End Sub

  Private Sub DatabaseMainForm_MdiChildActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MdiChildActivate
    ' Aktionsschaltflächen und Menüs pflegen
    EnableDataDocumentCommands()
  End Sub

  Private Sub CDataExplorer_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CDataExplorer.VisibleChanged
    ' Going through the DataExplorerVisible setter also keeps the splitter and menu check in step,
    ' and creates or refreshes the explorer service when the explorer becomes visible.
    Me.DataExplorerVisible = Me.CDataExplorer.Visible
  End Sub

  ''' <summary>
  ''' Covers three cases. With no visible editor, a new one opens. When the editor already shows the
  ''' requested master form, it only displays the row. Otherwise the old editor closes and a new one
  ''' opens for the new form.
  ''' </summary>
  Private Sub CDataExplorer_ShowRow(ByVal sender As Object, ByVal e As DataExplorer.ShowRowEventArgs) Handles CDataExplorer.ShowRow
    If Me.myDataExplorerForm Is Nothing OrElse
        Not Me.myDataExplorerForm.Visible Then

      Me.myDataExplorerForm = Me.myApplicationCompleter.ShowDatabaseForm(e.Form, e.PrimaryKey)

    ElseIf Me.myDataExplorerForm.MasterForm Is e.Form Then
      Me.myDataExplorerForm.DisplayRows(New Guid() {e.PrimaryKey}, True)

    Else
      ' Close raises Closed, which sets the field to Nothing before the new window is assigned.
      Me.myDataExplorerForm.Close()
      Me.myDataExplorerForm = Me.myApplicationCompleter.ShowDatabaseForm(e.Form, e.PrimaryKey)
    End If
    ' ShowDatabaseForm can return Nothing, so maximizing checks the field first.
    If Me.myDataExplorerForm IsNot Nothing AndAlso
        CDataExplorer.AutoMaximize Then
      Me.myDataExplorerForm.WindowState = FormWindowState.Maximized
    End If
  End Sub

  Private Sub myDataExplorerForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles myDataExplorerForm.Closed
    Me.myDataExplorerForm = Nothing
  End Sub


  Private Sub myTaskPaneWindow_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles myTaskPaneWindow.FormClosed
    Me.myTaskPaneWindow = Nothing
  End Sub

  Private Sub CReportingServicesRefreshTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CReportingServicesRefreshTimer.Tick
    ' While a refresh task is pending, the guard in RefreshReportingServices makes this tick do
    ' nothing.
    Me.RefreshReportingServices()
  End Sub


  Private Sub ApplicationMainForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
    ' The timer is switched on the first time the form becomes visible and is not switched off in
    ' this class.
    If Me.Visible Then
      Me.CReportingServicesRefreshTimer.Enabled = True
    End If
  End Sub

#Region " Menu Commands "


#Region " File Menu "

  Private Sub MenuItemFile_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemFile.DropDownOpening
    ' Aktionsschaltflächen und Menüs pflegen 
    EnableDataDocumentCommands()
  End Sub

  Private Sub MenuItemClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemClose.Click
    ' The Boolean result of the call is ignored here.
    Me.CloseActiveDocument()
  End Sub

  Private Sub MenuItemCloseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemCloseAll.Click
    Me.CloseAllDataDocuments()
  End Sub

  Private Sub MenuItemSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSave.Click
    Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Save, False)
  End Sub

  Private Sub MenuItemQuit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemQuit.Click
    ' Uses Close, so the confirmation in FormClosing still applies.
    Me.Close()
  End Sub

  ''' <summary>
  ''' Attached in CompleteMenu only to MasterFormToolStripMenuItem instances, which makes the cast
  ''' valid.
  ''' </summary>
  Private Sub ViewMenuItemClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Me.myApplicationCompleter.ShowDatabaseForm(DirectCast(sender, MasterFormToolStripMenuItem).MasterForm)
  End Sub

  Private Sub FindViewSearchTemplateMenuItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Attached in CompleteMenu only to FindViewSearchTemplateToolStripMenuItem instances.
    Me.myApplicationCompleter.ExecuteSearchTemplate(DirectCast(sender, FindViewSearchTemplateToolStripMenuItem).SearchTemplate)
  End Sub

#End Region


#Region " Edit Menu "

  Private Sub MenuItemEdit_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemEdit.DropDownOpening
    ' Aktionsschaltflächen und Menüs pflegen
    EnableDataDocumentCommands()
  End Sub

  Private Sub MenuItemCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemCut.Click
    Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Cut, False)
  End Sub

  Private Sub MenuItemCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemCopy.Click
    Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Copy, False)
  End Sub

  Private Sub MenuItemPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemPaste.Click
    Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Paste, False)
  End Sub

  Private Sub MenuItemDeleteRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemDeleteRow.Click
    ' Delete is the only menu command in this form that asks the user first.
    Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Delete, True)
  End Sub

  Private Sub MenuItemDuplicateRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemDuplicateRow.Click
    Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Duplicate, False)
  End Sub

  Private Sub MenuItemMergeRow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemMergeRow.Click
    Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Merge, False)
  End Sub

#End Region

#Region " View Menu "

  Private Sub MenuItemView_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemView.DropDownOpening
    ' Aktionsschaltflächen und Menüs pflegen
    EnableDataDocumentCommands()
  End Sub

  Private Sub MenuItemReload_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemReload.Click

    Me.Cursor = Cursors.WaitCursor
    Try
      ' Both caches are cleared before the reload so the active document reads fresh reference
      ' data and dynamic fields. The cursor is restored in Finally even if the reload fails.
      ReferenceDataCache.Flush()
      Me.myApplicationCompleter.ApplicationDescription.Database.InvalidateDynamicFieldCaches()
      Me.PerformDataDocumentCommand(IDataDocument.DataDocumentCommand.Reload, False)
    Finally
      Me.Cursor = Cursors.Default
    End Try

  End Sub

  Private Sub MenuItemDataExplorer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemDataExplorer.Click
    ' Goes through the property so the splitter and menu check follow the new state.
    Me.DataExplorerVisible = Not Me.DataExplorerVisible
  End Sub

  Private Sub MenuItemTaskPane_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemTaskPane.Click
    Me.ShowTaskPaneWindow()
  End Sub

#End Region

  Private Sub ProcedureToolStripMenuItemClickEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Attached in CompleteMenu only to ProcedureToolStripMenuItem instances.
    With DirectCast(sender, ProcedureToolStripMenuItem)
      Me.ApplicationCompleter.InvokeProcedure(.Procedure)
    End With
  End Sub

  Private Sub ArbitraryRestrictionToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    With DirectCast(sender, ArbitraryRestrictionToolStripMenuItem)
      ' CloseAllDataDocuments returns True whenever it runs without an exception, even if a
      ' vetoing child stays open. It returns False only after a logged exception, and in that case
      ' the restriction is left unchanged.
      If Me.CloseAllDataDocuments Then
        ReferenceDataCache.Flush()
        .Restriction.Reset()
        .Restriction.Demand(True)
      End If
    End With
  End Sub

#Region " Options Menu "

  Private Sub MenuItemOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Attached in CompleteMenu to the Options item, which exists only when general or user options
    ' are defined. Using disposes the dialog after it closes.
    Using dialog As New OptionDialog(Me.myApplicationCompleter)
      dialog.ShowDialog()
    End Using
  End Sub
#End Region

#Region " Window Menu "

  Private Sub MenuItemWindows_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemWindows.DropDownOpening
    ' The item is enabled only for a visible child that implements IPersistentAppearanceForm and
    ' is not minimized. Its check mark shows that child's current setting.
    If Me.ActiveMdiChild IsNot Nothing AndAlso
        Me.ActiveMdiChild.Visible AndAlso
        TypeOf Me.ActiveMdiChild Is IPersistentAppearanceForm Then

      Me.MenuItemPersistAppearance.Enabled =
          Me.ActiveMdiChild.WindowState <> FormWindowState.Minimized
      Me.MenuItemPersistAppearance.Checked =
          DirectCast(Me.ActiveMdiChild, IPersistentAppearanceForm).PersistAppearance

    Else
      Me.MenuItemPersistAppearance.Enabled = False
      Me.MenuItemPersistAppearance.Checked = False
    End If
  End Sub

  Private Sub MenuItemTileHorizontal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemTileHorizontal.Click
    Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal)
  End Sub

  Private Sub MenuItemTileVertical_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemTileVertical.Click
    Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
  End Sub

  Private Sub MenuItemCascade_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemCascade.Click
    Me.LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
  End Sub

  Private Sub MenuItemArrangeIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemArrangeIcons.Click
    Me.LayoutMdi(System.Windows.Forms.MdiLayout.ArrangeIcons)
  End Sub

  Private Sub MenuItemPersistAppearance_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemPersistAppearance.Click
    ' Repeats the checks from the drop-down handler, because the active child can change between
    ' opening the menu and clicking.
    If Me.ActiveMdiChild IsNot Nothing AndAlso
        Me.ActiveMdiChild.Visible AndAlso
        TypeOf Me.ActiveMdiChild Is IPersistentAppearanceForm Then

      With DirectCast(Me.ActiveMdiChild, IPersistentAppearanceForm)
        .PersistAppearance = Not .PersistAppearance
      End With
    End If
  End Sub

#End Region

#Region " Help Menu "

  <SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub MenuItemOpenInformationalWebsite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemOpenInformationalWebsite.Click

    Try
      ' Only reachable after CompleteMenu made the item visible, which requires a website to be
      ' defined.
      System.Diagnostics.Process.Start(Me.ApplicationCompleter.ApplicationDescription.InformationalWebsite.ToString)
    Catch ex As Exception
      ' Logging muss auf alle Fälle gelingen!
      Logging.Log(ex)
    End Try

  End Sub

  Private Sub MenuItemInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemInfo.Click
    InfoDialog.ShowInfoDialog(
        Application.ProductName,
        String.Format(
            "{0} (Programmstand {1:d})",
            Application.ProductVersion,
            #1/1/2000#.AddDays(New Version(Application.ProductVersion).Build)),
        Me.Icon, Me)
  End Sub

#End Region

#End Region

  ''' <summary>
  ''' Write-once: Nothing throws ArgumentNullException and a second assignment throws
  ''' InvalidOperationException. The getter returns Nothing until the first assignment.
  ''' </summary>
  Public Property ApplicationCompleter() As ApplicationCompleter
    Get
      Return Me.myApplicationCompleter
    End Get
    Set(ByVal value As ApplicationCompleter)
      If value Is Nothing Then
        Throw New ArgumentNullException("ApplicationCompleter")
      End If

      If Me.myApplicationCompleter Is Nothing Then
        Me.myApplicationCompleter = value

      Else
        Throw New InvalidOperationException("ApplicationCompleter kann nur ein Mal gesetzt werden.")
      End If

    End Set
  End Property


  <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
  Public Overridable Sub CompleteMenu()
    Me.myDefaultText = Me.Text

    If Me.MenuItemFile.DropDownItems.Count > 0 Then
      ' The separator sits at position 0 so that everything inserted later at index ends up above
      ' it.
      Me.MenuItemFile.DropDownItems.Insert(0, New ToolStripSeparator)
    End If

    Dim submenu As ToolStripMenuItem
    Dim menuItem As ProcedureToolStripMenuItem

    ' Advances only for important forms. "Alle Dateien" and "Vordefinierte Suche" are both
    ' inserted at the same index, so the later one lands above the earlier.
    Dim index As Integer = 0
    ' Set when at least one permitted master form is not important, which is the only case where
    ' "Alle Dateien" is built.
    Dim allDefined = False
    Dim othersItem As ToolStripMenuItem

    For Each masterForm As MasterForm In Me.myApplicationCompleter.ApplicationDescription.MasterForms
      ' Nur Masterblätter anzeigen, zu denen auch Datenbankberechtigungen vorhanden sind.
      If (masterForm.View.GetCurrentUserPermissions(Me.myApplicationCompleter.RoleMembershipChecker).Operations And masterForm.Table.MaxUIOperations) <> 0 Then

        If masterForm.IsImportant Then
          Dim importantItem = New MasterFormToolStripMenuItem(masterForm)
          ' Takes the icon from the first table of the first view part, so each such view needs at
          ' least one part with at least one table.
          Dim tableIconHint = Hints.TableIconHint.Find(
              masterForm.View.ViewParts(0).
              ViewTables(0).Table.Hints)

          If tableIconHint IsNot Nothing Then
            importantItem.Image = tableIconHint.IconAsBitmap
          End If

          AddHandler importantItem.Click, AddressOf Me.ViewMenuItemClickEventHandler
          Me.MenuItemFile.DropDownItems.Insert(index, importantItem)
          index += 1
        Else ' Sonstige Tabellen
          allDefined = True
        End If
      End If
    Next

    ' Listen nur dann anzeigen, wenn es auch wirklich unwichtige Formulare gibt

    ' Unwichtige Formulare

    If allDefined Then

      Dim miAll As New ToolStripMenuItem("Alle Dateien")
      Dim allMasterForms = Me.myApplicationCompleter.ApplicationDescription.MasterFormsAlphabetically
      submenu = miAll
      Me.MenuItemFile.DropDownItems.Insert(index, miAll)

      ' Groups the permitted, non-important forms by the upper-case first character of
      ' FriendlyName, keeping the alphabetical order. FriendlyName(0) requires names that are not
      ' empty.
      For Each alphabeticGroup In From masterForm In allMasterForms
                                  Where (masterForm.View.GetCurrentUserPermissions(Me.myApplicationCompleter.RoleMembershipChecker).Operations And masterForm.Table.MaxUIOperations) <> Operations.None AndAlso
                                      Not masterForm.IsImportant
                                  Group By FirstCharacter = Char.ToUpper(masterForm.FriendlyName(0)) Into Group

        ' Counts the whole alphabetical list, not only the filtered forms. With 30 master forms
        ' each letter gets its own submenu; with 20, submenu stays miAll and every item goes
        ' straight into it.
        If allMasterForms.Count > 25 Then

          submenu = New ToolStripMenuItem(alphabeticGroup.FirstCharacter)
          miAll.DropDownItems.Add(submenu)
        End If

        For Each masterForm In alphabeticGroup.Group
          Dim itemOther = New MasterFormToolStripMenuItem(masterForm)
          Dim tableIconHint = Hints.TableIconHint.Find(
              masterForm.View.ViewParts(0).
              ViewTables(0).Table.Hints)

          If tableIconHint IsNot Nothing Then
            itemOther.Image = tableIconHint.IconAsBitmap
          End If

          AddHandler itemOther.Click, AddressOf Me.ViewMenuItemClickEventHandler
          submenu.DropDownItems.Add(itemOther)
        Next
      Next

    End If

    othersItem = Nothing

    ' A table gets a search entry only when it has a master form, a find view with at least one
    ' search template, and an edit view whose current user may insert into the first table. The
    ' "Vordefinierte Suche" container is created for the first such table.
    For Each templateTable In Me.myApplicationCompleter.ApplicationDescription.Database.TablesInFriendlyNameOrder
      If templateTable.MasterForm IsNot Nothing AndAlso
          templateTable.FindView IsNot Nothing AndAlso
          templateTable.FindView.SearchTemplates.Count > 0 AndAlso
          templateTable.EditView IsNot Nothing AndAlso
          templateTable.EditView.GetCurrentUserPermissions(Me.myApplicationCompleter.RoleMembershipChecker).IsGranted(Operations.InsertIntoFirstTable) Then

        If othersItem Is Nothing Then
          othersItem = New ToolStripMenuItem("Vordefinierte Suche")
          Me.MenuItemFile.DropDownItems.Insert(index, othersItem)
        End If

        ' One submenu per table, holding one item for each of its search templates.
        Dim fictitiousItem As New ToolStripMenuItem(templateTable.FriendlyName)
        othersItem.DropDownItems.Add(fictitiousItem)
        For Each searchTemplate In templateTable.FindView.SearchTemplates
          Dim menuItemSearchTemplate = New FindViewSearchTemplateToolStripMenuItem(searchTemplate)
          AddHandler menuItemSearchTemplate.Click, AddressOf Me.FindViewSearchTemplateMenuItemClicked
          fictitiousItem.DropDownItems.Add(menuItemSearchTemplate)
        Next
      End If
    Next

    ' Each restriction adds an item to Tools and is also stored in the list behind
    ' MenuItemsChangeArbitraryRestriction.
    For Each arbitraryRestriction As ArbitraryRestriction In Me.ApplicationCompleter.ApplicationDescription.Database.ArbitraryRestrictions
      Dim arbitraryRestrictionItem As New ArbitraryRestrictionToolStripMenuItem(arbitraryRestriction)
      AddHandler arbitraryRestrictionItem.Click, AddressOf Me.ArbitraryRestrictionToolStripMenuItem_Click
      Me.MenuItemTools.Visible = True
      Me.MenuItemTools.DropDownItems.Add(arbitraryRestrictionItem)
      Me.myMenuItemsChangeArbitraryRestriction.Add(arbitraryRestrictionItem)
    Next

    For Each procedure In Me.ApplicationCompleter.ApplicationDescription.Database.Procedures
      ' VB And does not short-circuit, so the permission check runs even when AutoOffer is False.
      If procedure.AutoOffer And
          procedure.Permissions.GetCurrentUserPermissions.IsGranted(Operations.SelectFromAllTables) Then

        ' Report procedures go under Reports and all others under Tools; either menu becomes
        ' visible only when it receives an item.
        If procedure.Usage = ProcedureUsage.Report Then
          Me.MenuItemReports.Visible = True
          submenu = Me.MenuItemReports
        Else
          Me.MenuItemTools.Visible = True
          submenu = Me.MenuItemTools
        End If

        ' Submenü verwenden?
        If procedure.AutoOfferSubmenu.Length > 0 Then
          Dim optionsGroup As ToolStripMenuItem = Nothing
          ' Reuses an existing submenu whose text matches. The loop casts each entry to
          ' ToolStripMenuItem, so the target menu must hold only menu items at this point.
          For Each item As ToolStripMenuItem In submenu.DropDownItems
            If item.Text = procedure.AutoOfferSubmenu Then
              optionsGroup = item
              Exit For
            End If
          Next
          If optionsGroup Is Nothing Then
            submenu = CType(submenu.DropDownItems.Add(procedure.AutoOfferSubmenu), ToolStripMenuItem)
          Else
            submenu = optionsGroup
          End If
        End If

        menuItem = New ProcedureToolStripMenuItem(procedure)
        AddHandler menuItem.Click, AddressOf Me.ProcedureToolStripMenuItemClickEventHandler
        submenu.DropDownItems.Add(menuItem)

      End If
    Next

    ' Abschließender Menüeintrag "Optionen"
    If Me.ApplicationCompleter.ApplicationDescription.GeneralOptions.Count > 0 Or
        Me.ApplicationCompleter.ApplicationDescription.UserOptions.Count > 0 Then

      ' Added after the restriction and procedure items, so it appears last in Tools.
      Me.MenuItemTools.Visible = True
      Me.MenuItemTools.DropDownItems.Add(
          New System.Windows.Forms.ToolStripMenuItem(
          "Optionen...",
          Nothing,
          AddressOf Me.MenuItemOptions_Click))

    End If

    ' The menu text is the application name followed by " Online...".
    If Me.ApplicationCompleter.ApplicationDescription.InformationalWebsite IsNot Nothing Then
      With Me.MenuItemOpenInformationalWebsite
        .Text = Me.ApplicationCompleter.ApplicationDescription.Name & " Online..."
        .Visible = True
      End With
    End If
  End Sub

  ''' <summary>
  ''' Filled by CompleteMenu. The property returns a new array each time, so callers cannot change
  ''' this list through it.
  ''' </summary>
  Private myMenuItemsChangeArbitraryRestriction As New List(Of ArbitraryRestrictionToolStripMenuItem)

  Public ReadOnly Property MenuItemsChangeArbitraryRestriction() As ArbitraryRestrictionToolStripMenuItem()
    Get
      Return myMenuItemsChangeArbitraryRestriction.ToArray
    End Get
  End Property


  ''' <summary>
  ''' Lets a hosted document ask for the menu states to be recomputed after its own state changes.
  ''' </summary>
  Public Sub RequeryAvailableCommands() Implements IDataDocumentHost.RequeryAvailableCommands
    EnableDataDocumentCommands()
  End Sub


  Protected ReadOnly Property MenuStrip() As MenuStrip
    Get
      Return Me.myMenuStrip
    End Get
  End Property


  <SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Public Function CloseActiveDocument() As Boolean
    Try
      If Me.ActiveMdiChild IsNot Nothing AndAlso
          Me.ActiveMdiChild.Visible Then

        Me.ActiveMdiChild.Close()

      End If
      EnableDataDocumentCommands()
      Return True

    Catch ex As Exception
      Logging.Log(ex)

    Finally
      EnableDataDocumentCommands()
    End Try
  End Function

  <SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Public Function CloseAllDataDocuments() As Boolean
    Try
      For Each child In Me.MdiChildren
        If child.Visible Then
          Dim vetoer = TryCast(child, ICloseAllWindowsVeto)
          If vetoer Is Nothing OrElse
              vetoer.ShouldCloseOnCloseAllWindows Then

            child.Close()

          End If
        End If
      Next
      EnableDataDocumentCommands()
      Return True
    Catch ex As Exception
      ' Logging muss auf alle Fälle gelingen
      Logging.Log(ex)

    Finally
      EnableDataDocumentCommands()
    End Try
  End Function


  ''' <summary>
  ''' Nothing until CompleteMenu has run.
  ''' </summary>
  Public ReadOnly Property DefaultText() As String
    Get
      Return Me.myDefaultText
    End Get
  End Property


  ''' <summary>
  ''' Liefert den Haupfenstertitel mit Berücksichtigung der aktuellen willkürlichen Einschränkungen.
  ''' </summary>
  Public ReadOnly Property DefaultTextIncludingArbitraryRestrictions() As String
    Get
      ' Restrictions without a value, or with DisplayStyle 0, add nothing. With a default title
      ' "App" and a restriction value described as "North", DisplayStyle 1 gives "App - North".
      ' DisplayStyle 2 with FriendlyName "Region" gives "App - Region North".
      Dim result = Me.DefaultText
      For Each restriction As ArbitraryRestriction In Me.myApplicationCompleter.ApplicationDescription.Database.ArbitraryRestrictions
        If restriction.HasValue Then
          If restriction.DisplayStyle <> 0 Then
            result &= " - "
            If restriction.DisplayStyle = 2 Then
              result &= restriction.FriendlyName & " "
            End If
            result &= restriction.Table.RowDescription(restriction.Value)
          End If
        End If
      Next
      Return result
    End Get
  End Property


  ''' <summary>
  ''' The setter keeps the splitter and menu check in step with visibility. On the first show it
  ''' gives the explorer the window icon and a new Service, and later shows only refresh its data.
  ''' </summary>
  Public Property DataExplorerVisible() As Boolean
    Get
      Return Me.CDataExplorer.Visible
    End Get
    Set(ByVal value As Boolean)
      Me.CDataExplorer.Visible = value
      Me.CDataExplorerSplitter.Enabled = value
      Me.MenuItemDataExplorer.Checked = value
      If value Then
        If Me.CDataExplorer.Service Is Nothing Then
          Me.CDataExplorer.ApplicationIcon = Me.Icon
          Me.CDataExplorer.Service = New ApplicationCreator.DataExploration.Service()
        Else
          Me.CDataExplorer.RefreshData()
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stellt den Haupfenstertitel mit Berücksichtigung der aktuellen willkürlichen Einschränkungen wieder her.
  ''' </summary>
  Public Sub ResetMainFormTitleText()
    ' Call after a restriction value changes so the title shows the current restrictions.
    Me.Text = Me.DefaultTextIncludingArbitraryRestrictions
  End Sub

End Class
