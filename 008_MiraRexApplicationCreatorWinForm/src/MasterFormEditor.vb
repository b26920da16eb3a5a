' Hosts one master form's editors in a window. PrepareNewForm walks the form's layout hint through
' FillPlace, creating a table editor for each data form the user may see and nesting the editors
' in tabs and splitters. Each editor is recorded in myEditorsByDataForm, keyed by its data form;
' most operations start at the master form and recurse through DetailForms, looking up each editor
' there. Saving runs one transaction over the whole tree in a fixed order: announce, delete,
' insert or update, finish, then accept or forget the changes. When the user closes the window it
' is hidden and pushed onto a shared per-master-form stack, and GetCachedOrCreateNew reuses it
' from there instead of building a new one.
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.WinForms.Controls
Imports MiraRex.ApplicationCreator.WinForms.Hints

Partial Public Class MasterFormEditor

	Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

       Implements IDataDocument
       Implements IPreferredSize
       Implements IDefaultFocus
       Implements ICurrentContentDescriber

       ''' <summary>
       ''' Declared for IDataDocument; in this file it is raised only through
       ''' OnAvailableCommandsChanged.
       ''' </summary>
       Public Event AvailableCommandsChanged As EventHandler Implements IDataDocument.AvailableCommandsChanged

       ''' <summary>
       ''' Raises AvailableCommandsChanged with empty arguments, so handlers must ask
       ''' CommandAvailable for the new state.
       ''' </summary>
       Protected Sub OnAvailableCommandsChanged()
           RaiseEvent AvailableCommandsChanged(Me, EventArgs.Empty)
       End Sub

	#Region "Cached MasterFormEditors"

       ''' <summary>
       ''' Disposes every cached window of every master form, then empties the dictionary, so the
       ''' next GetCachedOrCreateNew call for any master form builds a new window. Windows currently
       ''' shown have already been popped off their stacks and are left alone.
       ''' </summary>
       Public Shared Sub ClearMasterFormEditorCache()
           For Each cachedStack As Stack(Of MasterFormEditor) In myCachedMasterFormEditorsByMasterForm.Values
               While cachedStack.Count > 0
                   cachedStack.Pop.Dispose()
               End While
           Next
           myCachedMasterFormEditorsByMasterForm.Clear()
       End Sub

       ''' <summary>
       ''' Pops disposed windows off the top of the master form's stack and stops at the first one
       ''' that is still alive; disposed windows lower down stay. Callers run this before checking
       ''' Count, so the window on top is never a disposed one.
       ''' </summary>
       Private Shared Sub RemoveDisposedFormsFromCache(ByVal masterForm As MasterForm)
           If myCachedMasterFormEditorsByMasterForm.ContainsKey(masterForm) Then
               Dim cachedStack As Stack(Of MasterFormEditor) = myCachedMasterFormEditorsByMasterForm(masterForm)
               While cachedStack.Count > 0
                   If Not cachedStack.Peek.IsDisposed Then Exit Sub
                   cachedStack.Pop()
               End While
           End If
       End Sub

       ''' <summary>
       ''' Empties this master form's stack, disposing each cached window that is not disposed yet;
       ''' the empty stack stays in the dictionary. After this, no earlier window of that master
       ''' form can be reused.
       ''' </summary>
       Private Sub RemoveFormsFromCache(ByVal masterForm As MasterForm)
           If myCachedMasterFormEditorsByMasterForm.ContainsKey(masterForm) Then
               Dim cachedStack As Stack(Of MasterFormEditor) = myCachedMasterFormEditorsByMasterForm(masterForm)
               While cachedStack.Count > 0
                   Dim cachedForm As MasterFormEditor = cachedStack.Pop()
                   If Not cachedForm.IsDisposed Then
                       cachedForm.Dispose()
                   End If
               End While
           End If
       End Sub

       ''' <summary>
       ''' Takes the top window off the stack, so the caller must first make sure the stack is not
       ''' empty. Reference data is reloaded before showing, the window is restored from minimized
       ''' and appearance persistence is switched back on. If no stored appearance can be restored,
       ''' the window is sized to its preferred size without applying sizes to its children.
       ''' </summary>
       Private Shared Function ReactivateForm(ByVal masterForm As MasterForm) As MasterFormEditor
           Dim result As MasterFormEditor = myCachedMasterFormEditorsByMasterForm(masterForm).Pop()

           result.ReloadReferenceData()

           If result.WindowState = FormWindowState.Minimized Then result.WindowState = FormWindowState.Normal
           result.PersistAppearance = True
           If Not result.RestoreAppearance(True) Then result.Size = New Size(result.PreferredWidth(False), result.PreferredHeight(False))

           result.Show()
           result.Activate()
           Return result
       End Function

       ''' <summary>
       ''' Opens a window positioned on one row. A cached window is reused and moved to the row
       ''' through DisplayRow when primaryKey is not Guid.Empty; with Guid.Empty it is not asked to
       ''' show any row. A new window receives the key through PrepareNewForm with usePrimaryKey
       ''' True, so it needs no DisplayRow call.
       ''' </summary>
       Public Shared Function GetCachedOrCreateNew(ByVal masterForm As MasterForm, ByVal applicationCompleter As ApplicationCompleter, ByVal primaryKey As Guid) As MasterFormEditor
           If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
           If applicationCompleter Is Nothing Then Throw New ArgumentNullException("applicationCompleter")
           RemoveDisposedFormsFromCache(masterForm)

           ' Set only on the cached path; a new window loads the row while it is being prepared.
           Dim displayRow As Boolean

           If myCachedMasterFormEditorsByMasterForm.ContainsKey(masterForm) AndAlso myCachedMasterFormEditorsByMasterForm(masterForm).Count > 0 Then
               GetCachedOrCreateNew = ReactivateForm(masterForm)
               displayRow = (primaryKey <> Guid.Empty)
           Else
               GetCachedOrCreateNew = New MasterFormEditor
               GetCachedOrCreateNew.PrepareNewForm(masterForm, applicationCompleter, True, primaryKey, False)
               displayRow = False
           End If
           ' DisplayRow also refreshes the row marker after the move.
           If displayRow Then GetCachedOrCreateNew.DisplayRow(primaryKey, False)
       End Function

       ''' <summary>
       ''' Opens a window for browsing or, with addNewRow, for entering a new row. A reused window
       ''' had its data cleared when it was cached, so its master data is reloaded here, but only
       ''' for tables that do not expect many rows. A new window passes View.HasFilterFields as
       ''' usePrimaryKey, together with Guid.Empty.
       ''' </summary>
       Public Shared Function GetCachedOrCreateNew(ByVal masterForm As MasterForm, ByVal applicationCompleter As ApplicationCompleter, ByVal addNewRow As Boolean) As MasterFormEditor
           If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
           If applicationCompleter Is Nothing Then Throw New ArgumentNullException("applicationCompleter")
           RemoveDisposedFormsFromCache(masterForm)

           If myCachedMasterFormEditorsByMasterForm.ContainsKey(masterForm) AndAlso myCachedMasterFormEditorsByMasterForm(masterForm).Count > 0 Then
               GetCachedOrCreateNew = ReactivateForm(masterForm)
               If Not masterForm.Table.ManyRowsExpected Then GetCachedOrCreateNew.MasterEditor.LoadData()
               ' On a reused window the new row is added here; a new window adds it inside
               ' PrepareNewForm.
               If addNewRow Then
                   GetCachedOrCreateNew.AddNewRow()
               Else
                   GetCachedOrCreateNew.DefaultFocus()
               End If
           Else
               GetCachedOrCreateNew = New MasterFormEditor
               GetCachedOrCreateNew.PrepareNewForm(masterForm, applicationCompleter, masterForm.View.HasFilterFields, Guid.Empty, addNewRow)
           End If
       End Function

	#End Region


	#Region "Register Changes, Save, Reload, Delete"

	''' <summary>
	''' Returns True when the caller may go on to replace or discard the current data: when nothing
	''' changed, when the user chose to save and the save succeeded, or when the user chose not to
	''' save, in which case pending edits are cancelled. Cancel returns False. Closing, reloading
	''' and loading another master row all depend on this answer.
	''' </summary>
	Private Function CheckUnsavedData() As Boolean
		EndCurrentEdit()
		If Me.HasChanges() Then
			' The window is restored and activated so the question appears next to the form it
			' concerns.
			If Me.WindowState = FormWindowState.Minimized Then
				Me.WindowState = FormWindowState.Normal
			End If
			Me.Activate()
               Select Case MessageBox.Show(String.Format("Das Formular ""{0}"" enthält ungespeicherte Änderungen. Wollen Sie die Änderungen speichern?", Me.Text), MessageBoxCaption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                   Case DialogResult.Yes
                       ' Saving goes through PerformCommand, so Save's validation and error
                       ' messages apply, and a failed save stops the caller.
                       Return PerformCommand(IDataDocument.DataDocumentCommand.Save, False)
                   Case DialogResult.No
                       CancelCurrentEdit()
                       Return True
                   Case DialogResult.Cancel
                       Return False
               End Select
           Else
               Return True
           End If
	End Function

	''' <summary>
	''' Validates the current rows of the whole tree before the database is touched; invalid data
	''' returns False and nothing is saved. On success the row marker shows saved. On failure,
	''' savedSomething receives SaveData's rolled-back flag. A rollback means nothing was written.
	''' Without a rollback, for example after an exception following Commit during AcceptChanges or
	''' the reload, part of the changes may already be stored, and a warning says so.
	''' </summary>
	Private Function TrySave() As Boolean
		If CheckCurrentRowDataIsValid() Then
			Dim result As Boolean
			Dim savedSomething As Boolean
			' The cursor is reset in Finally because exceptions that are not user exceptions
			' propagate out of SaveData.
			Try
				Me.Cursor = Cursors.WaitCursor
				SaveData(result, savedSomething)
			Finally
				Me.Cursor = Cursors.Default
			End Try

			If result Then
				cRowMarker.State = RowMarker.RowMarkerState.Saved
				Return True
			Else
				If savedSomething Then
					MessageBox.Show("Es wurden keine Änderungen gespeichert.", MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
                   Else
                       MessageBox.Show("Änderungen könnten teilweise, aber nicht vollständig gespeichert worden sein.", MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                   End If
                   Return False
               End If
           Else
               Return False
           End If
       End Function

	''' <summary>
	''' With askUserFirst False no dialog is shown and the command proceeds; otherwise only OK
	''' confirms it.
	''' </summary>
	Private Function UserConfirmsCommand(ByVal askUserFirst As Boolean, ByVal message As String) As Boolean
		If askUserFirst Then
               Return (MessageBox.Show(message, MessageBoxCaption, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = DialogResult.OK)
           Else
               Return True
           End If
       End Function

	#End Region

	#Region "Preparations For Display"

	''' <summary>
	''' Hidden windows kept for reuse, one stack per master form. HideAndCacheForm pushes and
	''' ReactivateForm pops, so the most recently hidden window is reused first. The dictionary is
	''' Shared, so it is common to all instances.
	''' </summary>
	Private Shared myCachedMasterFormEditorsByMasterForm As New Dictionary(Of MasterForm, Stack(Of MasterFormEditor))

	''' <summary>
	''' Sets the caption and description of one splitter pane, then fills the pane. An explicit
	''' place text wins over the form's friendly name, and a form description wins over its table's
	''' description; an empty string counts as absent. A place without a form hides the caption, and
	''' the pane is filled from its sub-place. Returns whether anything was put into the pane.
	''' </summary>
	Private Function FillSplitterPlace(ByVal place As TitledPlace, ByVal panel As DataFormPanel, ByVal usePrimaryKey As Boolean, ByVal primaryKey As Guid) As Boolean
		If place.Form Is Nothing Then
			panel.TextVisible = False
		Else
			If place.Text.Length = 0 Then
				panel.Text = place.Form.FriendlyName
			Else
				panel.Text = place.Text
			End If
               If place.Form.Description.Length > 0 Then
                   panel.Description = place.Form.Description
               Else
                   panel.Description = place.Form.Table.Description
               End If
           End If
           Return FillPlace(place, panel.Place, usePrimaryKey, primaryKey, False)
       End Function

       ''' <summary>
       ''' Builds a splitter and fills both panes before checking them. The splitter is registered
       ''' and returned only when at least one pane got content; otherwise Nothing comes back and
       ''' the caller adds nothing.
       ''' </summary>
       <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Private Function CreateSplitter(ByVal place As SplittedPlaceBase, ByVal vertical As Boolean, ByVal usePrimaryKey As Boolean, ByVal primaryKey As Guid) As DataFormSplitter
           Dim splitter As New DataFormSplitter(vertical, place.Place1, place.Place2)
           Dim place1Filled As Boolean = FillSplitterPlace(place.Place1, splitter.Place1, usePrimaryKey, primaryKey)
           Dim place2Filled As Boolean = FillSplitterPlace(place.Place2, splitter.Place2, usePrimaryKey, primaryKey)

           If place1Filled Or place2Filled Then
               myDockControls.Add(splitter)
               Return splitter
           End If
           Return Nothing
       End Function

       ''' <summary>
       ''' Recursively turns a layout place into controls inside target and returns True when
       ''' anything was added; the function name serves as the result variable and starts as False.
       ''' A place without a form is a container: tabs, a horizontal splitter or a vertical
       ''' splitter, each filled recursively, with empty tab pages and empty splitters dropped. A
       ''' place with a form becomes an editor, but only when the permissions allow it.
       ''' </summary>
       <SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Private Function FillPlace(ByVal place As Place, ByVal target As Control, ByVal usePrimaryKey As Boolean, ByVal primaryKey As Guid, ByVal parentIsTabPage As Boolean) As Boolean
           If place.Form Is Nothing Then
               If TypeOf place.SubPlace Is TabbedPlace Then
                   Dim tabs As DataFormTabs = New DataFormTabs
                   Dim tabbedSubPlace As TabbedPlace = CType(place.SubPlace, TabbedPlace)
                   For Each tabPlace As TabPlace In tabbedSubPlace.Tabs
                       Dim tabText As String
                       ' The form's friendly name is used only when the tab has a form and no text
                       ' of its own.
                       If tabPlace.Form Is Nothing OrElse tabPlace.Text.Length > 0 Then
                           tabText = tabPlace.Text
                       Else
                           tabText = tabPlace.Form.FriendlyName
                       End If

                       Dim tabPage As TabPage = New TabPage(tabText)
                       ' Pages whose place produced nothing are not added; FillPlace becomes True
                       ' as soon as one page is filled.
                       If FillPlace(tabPlace, tabPage, usePrimaryKey, primaryKey, True) Then
                           tabs.AddTabPage(tabPage)
                           FillPlace = True
                       End If
                   Next
                   tabs.Multiline = tabbedSubPlace.Multiline
                   tabbedSubPlace = Nothing
                   ' The tab control is registered for docking and attached only when at least one
                   ' page was added.
                   If FillPlace Then
                       myDockControls.Add(tabs)
                       target.Controls.Add(tabs)
                   End If
               ElseIf TypeOf place.SubPlace Is HorizontalSplitterPlace Then
                   ' A horizontal splitter place maps to vertical = False; the vertical case below
                   ' passes True.
                   Dim splitter As DataFormSplitter = CreateSplitter(CType(place.SubPlace, SplittedPlaceBase), False, usePrimaryKey, primaryKey)
                   If Not splitter Is Nothing Then
                       target.Controls.Add(splitter)
                       FillPlace = True
                   End If
               ElseIf TypeOf place.SubPlace Is VerticalSplitterPlace Then
                   Dim splitter As DataFormSplitter = CreateSplitter(CType(place.SubPlace, SplittedPlaceBase), True, usePrimaryKey, primaryKey)
                   If Not splitter Is Nothing Then
                       target.Controls.Add(splitter)
                       FillPlace = True
                   End If
               Else
                   ' Any other sub-place type, including Nothing, because TypeOf Nothing matches
                   ' no type, ends up here and throws.
                   Throw New System.NotImplementedException("Dieser SubPlace-Typ kann nicht realisiert werden.")
               End If
           Else
               ' Stays Nothing when permissions deny the form; then nothing is added and FillPlace
               ' stays False.
               Dim editor As ITableEditor = Nothing

               If TypeOf place.Form Is ReportDetailForm Then
                   Dim reportDetailForm As ReportDetailForm = CType(place.Form, ReportDetailForm)
                   If Not reportDetailForm.Table.EditView Is Nothing Then
                       ' Three-way mask: the user's operations on the edit view, the table's
                       ' maximum UI operations and the select-or-update mask must share a bit. For
                       ' example, a user with select and update on a table limited to select
                       ' passes through the select bit, while a user with update only on that
                       ' table gives zero. The report procedure must also grant select.
                       If (reportDetailForm.Table.EditView.GetCurrentUserPermissions().Operations And place.Form.Table.MaxUIOperations And (Operations.SelectFromAllTables Or Operations.UpdateFirstTable)) <> 0 Then
                           If reportDetailForm.ReportProcedure.Permissions.GetCurrentUserPermissions().IsGranted(Operations.SelectFromAllTables) Then
                               editor = New TableReportViewer(myApplicationCompleter, reportDetailForm)
                           End If
                       End If
                   End If
               Else
                   If (place.Form.View.GetCurrentUserPermissions().Operations And place.Form.Table.MaxUIOperations And (Operations.SelectFromAllTables Or Operations.UpdateFirstTable)) <> 0 Then
                       place.Form.Table.InvalidateDynamicFieldCaches()
                       If TypeOf place.Form Is DetailForm Then
                           ' A detail form gets the membership editor when that editor can handle
                           ' the table and the master table on the other side of the membership
                           ' does not expect many rows; otherwise it gets a normal TableEditor.
                           ' Detail editors ignore usePrimaryKey and primaryKey and start
                           ' disabled; RequeryDetailForms loads them and enables them once the
                           ' master row has a key.
                           If MembershipTableEditor.IsUsable(place.Form.Table) AndAlso Not CType(place.Form.Table, TableTypes.MembershipTable).ReferenceFieldOfOtherTable(CType(place.Form, DetailForm).ReferenceField.MasterTable).MasterTable.ManyRowsExpected Then
                               editor = New MembershipTableEditor(myApplicationCompleter, CType(place.Form, DetailForm), Me.ShortcutGenerator, parentIsTabPage)
                           Else
                               editor = New TableEditor(myApplicationCompleter, place.Form, True, Guid.Empty, Me.ShortcutGenerator, parentIsTabPage, myMasterForm, Me)
                           End If
                           CType(editor, Control).Enabled = False
                       Else
                           ' Forms that are not detail forms receive the requested key, which is
                           ' how the row reaches the master editor.
                           editor = New TableEditor(myApplicationCompleter, place.Form, usePrimaryKey, primaryKey, Me.ShortcutGenerator, parentIsTabPage, myMasterForm, Me)
                       End If
                   End If
               End If

               If Not editor Is Nothing Then
                   myDockControls.Add(CType(editor, Control))
                   ' Each data form may appear only once in the layout, because editors are looked
                   ' up by data form.
                   If myEditorsByDataForm.ContainsKey(place.Form) Then
                       Throw New InvalidOperationException(String.Format("Form {0} occurs more than once in MasterForm {1}.", place.Form.Name, myMasterForm.Name))
                   End If
                   myEditorsByDataForm(place.Form) = editor
                   ' The window listens to every editor, so saved state, validation, delete checks
                   ' and row changes are handled for the whole tree.
                   AddHandler editor.CheckSavedState, AddressOf EditorCheckSavedStateEventHandler
                   AddHandler editor.DataChanged, AddressOf EditorDataChangedEventHandler
                   AddHandler editor.CheckAllData, AddressOf EditorCheckAllDataEventHandler
                   AddHandler editor.RowDeleting, AddressOf EditorRowDeletingEventHandler
                   ' Only positioned editors report row changes. A key change runs
                   ' RequeryDetailForms for the sender's details, and the return event serves
                   ' going back to a calling form's reference box.
                   If TypeOf editor Is IPositionedTableEditor Then
                       With CType(editor, IPositionedTableEditor)
                           AddHandler .CurrentPrimaryKeyChanged, AddressOf EditorCurrentPrimaryKeyChangedEventHandler
                           AddHandler .ReturnToCallingForm, AddressOf EditorReturnToCallingFormEventHandler
                       End With
                   End If

                   target.Controls.Add(CType(editor, Control))
                   FillPlace = True
               End If
           End If
       End Function

       ''' <summary>
       ''' Set once by PrepareNewForm; every recursive walk over the tree starts at this form.
       ''' </summary>
       Private myMasterForm As MasterForm
	Private myApplicationCompleter As ApplicationCompleter
       ''' <summary>
       ''' One editor per data form in the layout. Forms hidden by permissions have no entry, so
       ''' lookups go through GetEditor and check for Nothing.
       ''' </summary>
       Private myEditorsByDataForm As New Dictionary(Of DataFormBase, ITableEditor)
       ''' <summary>
       ''' Each editor, tab control and splitter created by FillPlace; all are docked to Fill once
       ''' the layout is built.
       ''' </summary>
       Private myDockControls As New List(Of Control)

       ''' <summary>
       ''' Builds the window's content for one master form. Without a stored layout hint, every
       ''' split is horizontal. The window icon comes from the first table of the first view part.
       ''' Controls are created while layout is suspended, and then the master editor's events are
       ''' wired. MasterTableEditor casts to TableEditor, so the master form's editor must be one.
       ''' </summary>
       Private Sub PrepareNewForm(ByVal masterForm As MasterForm, ByVal applicationCompleter As ApplicationCompleter, ByVal usePrimaryKey As Boolean, ByVal primaryKey As Guid, ByVal addNewRow As Boolean)
           If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
           If applicationCompleter Is Nothing Then Throw New ArgumentNullException("applicationCompleter")

           myMasterForm = masterForm
           myApplicationCompleter = applicationCompleter

           Me.Cursor = Cursors.WaitCursor
           Dim layoutHint As MasterFormLayoutHint = MasterFormLayoutHint.Find(myMasterForm.Hints)
           If layoutHint Is Nothing Then
               layoutHint = New MasterFormLayoutHint(myMasterForm)
               layoutHint.SetAllHorizontalSplitters()
           End If

           Dim iconHint As TableIconHint = TableIconHint.Find(masterForm.View.ViewParts(0).ViewTables(0).Table.Hints)
           If Not iconHint Is Nothing Then Me.Icon = iconHint.Icon

           Try
               Me.Text = masterForm.FriendlyName
               SuspendLayout()
               ' The master editor exists only after this call, and every step below relies on it.
               FillPlace(layoutHint.MainPlace, cMainPanel, usePrimaryKey, primaryKey, False)
               ' If any later step throws, the Catch aborts this shortcut search and then
               ' rethrows.
               Me.ShortcutGenerator.StartFindingShortcuts()

               AddHandler MasterTableEditor().LoadPrimaryKey, AddressOf MasterFormEditorLoadPrimaryKeyEventHandler
               AddHandler MasterTableEditor().CurrentPrimaryKeyChanged, AddressOf MasterEditorPrimaryKeyChangedEventHandler

               ' Docking is applied after all controls exist, while layout is still suspended, so
               ' the layout is calculated on ResumeLayout.
               For Each control As Control In myDockControls
                   control.Dock = DockStyle.Fill
               Next

               ResumeLayout()
               If addNewRow Then
                   PerformCommand(IDataDocument.DataDocumentCommand.AddNew, False)
               End If
               ' Detail forms are loaded for whatever row the master editor shows at this point,
               ' including a row added just above.
               RequeryDetailForms(MasterTableEditor())

               SetRowMarkerState()
               UpdateCurrentContentDescription()
               ' The window and its children are sized to their preferred sizes first, and a
               ' stored appearance may then override that.
               Me.Width = PreferredWidth(True)
               Me.Height = PreferredHeight(True)
               RestoreAppearance()
           Catch
               Me.ShortcutGenerator.AbortFindingShortcuts()
               Throw
           Finally
               Me.Cursor = Cursors.Default
           End Try
       End Sub

       ''' <summary>
       ''' Returns Nothing for forms without an editor, for example forms the user may not see.
       ''' </summary>
       Private Function GetEditor(ByVal dataForm As DataFormBase) As ITableEditor
           If myEditorsByDataForm.ContainsKey(dataForm) Then
               Return myEditorsByDataForm(dataForm)
           Else
               Return Nothing
           End If
       End Function

       ''' <summary>
       ''' The master form's editor cast to TableEditor; an editor of another type makes the cast
       ''' throw.
       ''' </summary>
       Private Function MasterTableEditor() As TableEditor
           Return CType(GetEditor(myMasterForm), TableEditor)
       End Function

       ''' <summary>
       ''' Pushes the current row key of this editor and, recursively, of every detail editor.
       ''' PopPrimaryKeys walks the same tree, so each push must be matched by a pop on the same
       ''' layout; RefreshFormContents uses the pair to return each editor to its row.
       ''' </summary>
       Private Sub PushPrimaryKeys(ByVal editor As ITableEditor)
           Dim positionedEditor As IPositionedTableEditor = TryCast(editor, IPositionedTableEditor)
           If Not positionedEditor Is Nothing Then positionedEditor.PushCurrentPrimaryKey()
           For Each detailForm As DetailForm In editor.DataForm.DetailForms
               Dim detailEditor As ITableEditor = GetEditor(detailForm)
               If Not detailEditor Is Nothing Then PushPrimaryKeys(detailEditor)
           Next
       End Sub

       Private Sub PopPrimaryKeys(ByVal editor As ITableEditor)
           Dim positionedEditor As IPositionedTableEditor = TryCast(editor, IPositionedTableEditor)
           If Not positionedEditor Is Nothing Then positionedEditor.PopCurrentPrimaryKey()
           For Each detailForm As DetailForm In editor.DataForm.DetailForms
               Dim detailEditor As ITableEditor = GetEditor(detailForm)
               If Not detailEditor Is Nothing Then PopPrimaryKeys(detailEditor)
           Next
       End Sub

       ''' <summary>
       ''' Loads each direct detail editor with the rows for the master's current key. Each one is
       ''' enabled only when that key is not Guid.Empty, so a master without a current row leaves
       ''' its details disabled. Only direct detail forms are handled here.
       ''' </summary>
       Private Sub RequeryDetailForms(ByVal editor As TableEditor)
           Dim currentPrimaryKey As Guid = editor.CurrentPrimaryKey
           For Each detailForm As DetailForm In editor.DataForm.DetailForms
               Dim detailEditor As ITableEditor = GetEditor(detailForm)
               If Not detailEditor Is Nothing Then
                   detailEditor.LoadDetailData(currentPrimaryKey)
                   CType(detailEditor, Control).Enabled = Not currentPrimaryKey.Equals(Guid.Empty)
               End If
           Next
       End Sub


       ''' <summary>
       ''' Commits pending edits depth-first through the whole detail tree. A form without an editor
       ''' is skipped, but its details are still visited.
       ''' </summary>
       Private Sub EndCurrentEdit(ByVal form As DataFormBase)
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.EndCurrentEdit()
           For Each detailForm As DetailForm In form.DetailForms
               EndCurrentEdit(detailForm)
           Next
       End Sub

       Private Sub EndCurrentEdit()
           EndCurrentEdit(myMasterForm)
       End Sub

       ''' <summary>
       ''' Cancels the edit of this form's editor and of its direct detail editors.
       ''' </summary>
       Private Sub CancelCurrentEdit(ByVal form As DataFormBase)
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.CancelCurrentEdit()

           For Each detailForm As DetailForm In form.DetailForms
               editor = GetEditor(detailForm)
               If Not editor Is Nothing Then editor.CancelCurrentEdit()
           Next
       End Sub

       Private Sub CancelCurrentEdit()
           CancelCurrentEdit(myMasterForm)
       End Sub

       ''' <summary>
       ''' True as soon as this editor or any editor below it reports changes; a form without an
       ''' editor counts as unchanged.
       ''' </summary>
       Private Function HasChanges(ByVal form As DataFormBase) As Boolean
           Dim editor As ITableEditor = GetEditor(form)
           If editor Is Nothing Then
               HasChanges = False
           ElseIf editor.HasChanges Then
               HasChanges = True
           Else
               For Each detailForm As DetailForm In form.DetailForms
                   If HasChanges(detailForm) Then
                       Return True
                   End If
               Next
               HasChanges = False
           End If
       End Function

       ''' <summary>
       ''' Validates the current row of each positioned editor in the tree and stops at the first
       ''' invalid one. Editors that are not positioned, and forms without an editor, pass.
       ''' </summary>
       Private Function CheckCurrentRowDataIsValid(ByVal form As DataFormBase) As Boolean
           Dim editor As ITableEditor = GetEditor(form)
           If editor Is Nothing Then
               Return True
           End If

           If TypeOf editor Is IPositionedTableEditor AndAlso Not CType(editor, IPositionedTableEditor).CheckCurrentRowDataIsValid() Then
               Return False
           End If

           For Each detailForm As DetailForm In form.DetailForms
               If Not CheckCurrentRowDataIsValid(detailForm) Then
                   Return False
               End If
           Next
           Return True
       End Function

       ''' <summary>
       ''' Edits are ended first, so values still held in controls are validated too.
       ''' </summary>
       Private Function CheckCurrentRowDataIsValid() As Boolean
           EndCurrentEdit()
           Return CheckCurrentRowDataIsValid(myMasterForm)
       End Function

       ''' <summary>
       ''' Tells every editor that a save is coming before any transaction exists. The shared set is
       ''' passed on to every later save step, through to FinishSavingAfterTransaction.
       ''' </summary>
       Private Sub AnnounceSavingBeforeTransaction(ByVal form As DataFormBase, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.AnnounceSavingBeforeTransaction(tablesModifiedByBusinessRules)

           For Each detailForm As DetailForm In form.DetailForms
               AnnounceSavingBeforeTransaction(detailForm, tablesModifiedByBusinessRules)
           Next
       End Sub

       Private Sub AnnounceSaving(ByVal form As DataFormBase, ByVal transaction As IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.AnnounceSaving(transaction, tablesModifiedByBusinessRules)

           For Each detailForm As DetailForm In form.DetailForms
               AnnounceSaving(detailForm, transaction, tablesModifiedByBusinessRules)
           Next
       End Sub

       Private Sub FinishSaving(ByVal form As DataFormBase, ByVal transaction As IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.FinishSaving(transaction, tablesModifiedByBusinessRules)

           For Each detailForm As DetailForm In form.DetailForms
               FinishSaving(detailForm, transaction, tablesModifiedByBusinessRules)
           Next
       End Sub

       Private Sub FinishSavingAfterTransaction(ByVal form As DataFormBase, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table), ByVal exception As System.Exception)
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.FinishSavingAfterTransaction(tablesModifiedByBusinessRules, exception)

           For Each detailForm As DetailForm In form.DetailForms
               FinishSavingAfterTransaction(detailForm, tablesModifiedByBusinessRules, exception)
           Next
       End Sub

       ''' <summary>
       ''' Writes one kind of row change for the tree. With subFormsFirst, details are written
       ''' before their own form, depth-first; otherwise each form is written before its details. A
       ''' form without an editor is skipped, but its details are still written.
       ''' </summary>
       Private Sub SaveData(ByVal form As DataFormBase, ByVal transaction As IDbTransaction, ByVal rowState As DataRowState, ByVal subFormsFirst As Boolean, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))
           Dim editor As ITableEditor = GetEditor(form)
           If subFormsFirst Then
               For Each detailForm As DetailForm In form.DetailForms
                   SaveData(detailForm, transaction, rowState, subFormsFirst, tablesModifiedByBusinessRules)
               Next
               If Not editor Is Nothing Then editor.SaveData(transaction, rowState, tablesModifiedByBusinessRules)
           Else
               If Not editor Is Nothing Then editor.SaveData(transaction, rowState, tablesModifiedByBusinessRules)
               For Each detailForm As DetailForm In form.DetailForms
                   SaveData(detailForm, transaction, rowState, subFormsFirst, tablesModifiedByBusinessRules)
               Next
           End If
       End Sub

       ''' <summary>
       ''' Order inside the transaction: announce, deletions bottom-up, additions and modifications
       ''' top-down, finish. Deleting details first and writing masters first means no step leaves a
       ''' detail row pointing to a master row that is not there.
       ''' </summary>
       Private Sub SaveData(ByVal form As DataFormBase, ByVal transaction As IDbTransaction, ByVal tablesModifiedByBusinessRules As ObjectSet(Of Table))
           AnnounceSaving(form, transaction, tablesModifiedByBusinessRules)
           SaveData(form, transaction, DataRowState.Deleted, True, tablesModifiedByBusinessRules)
           SaveData(form, transaction, DataRowState.Added Or DataRowState.Modified, False, tablesModifiedByBusinessRules)
           FinishSaving(form, transaction, tablesModifiedByBusinessRules)
       End Sub

       ''' <summary>
       ''' After commit, each editor merges and accepts its changes. When that reports True, the
       ''' table change is broadcast through the data change notifier.
       ''' </summary>
       Private Sub AcceptChanges(ByVal form As DataFormBase)
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing AndAlso editor.MergeAndAcceptChangesForCommit() Then
               myApplicationCompleter.DataChangeNotifier.BroadcastTableChange(form.Table)
           End If
           For Each detailForm As DetailForm In form.DetailForms
               AcceptChanges(detailForm)
           Next
       End Sub

       Private Sub AcceptChanges()
           AcceptChanges(myMasterForm)
       End Sub

       ''' <summary>
       ''' After a failed save, each editor in the tree is told to forget the changes prepared for
       ''' the transaction.
       ''' </summary>
       Private Sub ForgetChanges(ByVal form As DataFormBase)
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.ForgetChangesForRollback()
           For Each detailForm As DetailForm In form.DetailForms
               ForgetChanges(detailForm)
           Next
       End Sub

       Private Sub ForgetChanges()
           ForgetChanges(myMasterForm)
       End Sub

	''' <summary>
	''' Saves the whole tree in one database transaction. On success, editors accept their changes,
	''' and if business rules modified any table the form is reloaded and revalidated. On any
	''' exception, editor changes are forgotten, the transaction is rolled back if Commit has not
	''' happened yet, and the editors are told about the exception. The connection is closed in
	''' every case.
	''' </summary>
	Private Sub SaveData(ByRef saveSuccessful As Boolean, ByRef saveRolledBack As Boolean)
           Dim specialErrorMessage As String = String.Empty

           Dim tablesModifiedByBusinessRules As New ObjectSet(Of Table)
           saveSuccessful = False
           saveRolledBack = False
           Dim connection As IDbConnection = myApplicationCompleter.DBFactory.CreateConnection()
           connection.Open()
           Try
               ' Runs before BeginTransaction, so editors prepare outside the transaction.
               AnnounceSavingBeforeTransaction(myMasterForm, tablesModifiedByBusinessRules)

               Dim transaction As IDbTransaction = connection.BeginTransaction
               Try
                   SaveData(myMasterForm, transaction, tablesModifiedByBusinessRules)
                   transaction.Commit()
                   ' Clearing the reference after Commit keeps the Catch from rolling back a
                   ' committed transaction; an exception from here on leaves saveRolledBack False.
                   transaction = Nothing
                   AcceptChanges()
                   saveSuccessful = True
                   ' Business rules changed data in these tables, so the form is reloaded through
                   ' the normal Reload command.
                   If tablesModifiedByBusinessRules.Count > 0 Then
                       PerformCommand(IDataDocument.DataDocumentCommand.Reload, False)
                       CheckCurrentRowDataIsValid()
                   End If
                   FinishSavingAfterTransaction(myMasterForm, tablesModifiedByBusinessRules, Nothing)
               Catch exception As System.Exception
                   ' Editors drop their pending state before the rollback and before the
                   ' after-transaction notice.
                   ForgetChanges()
                   If Not transaction Is Nothing Then
                       transaction.Rollback()
                       saveRolledBack = True
                   End If
                   FinishSavingAfterTransaction(myMasterForm, tablesModifiedByBusinessRules, exception)

                   ' Only exceptions that the DB factory classifies as user exceptions are shown
                   ' in a dialog; all others leave through the outer Finally, which still closes
                   ' the connection.
                   If myApplicationCompleter.DBFactory.IsUserException(exception, specialErrorMessage) Then
                       MessageBox.Show(exception.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                   Else
                       Throw
                   End If
               End Try
           Finally
               connection.Close()
           End Try
       End Sub

       ''' <summary>
       ''' The marker shows Edited while any editor in the tree has changes; HasChanges also ends
       ''' current edits as a side effect.
       ''' </summary>
       Private Sub SetRowMarkerState()
           If HasChanges() Then
               cRowMarker.State = RowMarker.RowMarkerState.Edited
           Else
               cRowMarker.State = RowMarker.RowMarkerState.Saved
           End If
       End Sub

       ''' <summary>
       ''' Refuses a delete when a detail form below the editor, at any depth, has rows and a
       ''' reference field that does not cascade deletes. errorForm receives the first such form in
       ''' depth-first order.
       ''' </summary>
       Private Function IsRowDeletingAllowed(ByVal editor As ITableEditor, ByRef errorForm As DetailForm) As Boolean
           For Each detailForm As DetailForm In editor.DataForm.DetailForms
               If detailForm.ReferenceField Is Nothing Then Return True

               Dim detailEditor As ITableEditor = GetEditor(detailForm)
               If Not detailEditor Is Nothing Then
                   If Not detailForm.ReferenceField.CascadeDeletes AndAlso detailEditor.ContainsDetailRows Then
                       errorForm = detailForm
                       Return False
                   End If
                   If Not IsRowDeletingAllowed(detailEditor, errorForm) Then Return False
               End If
           Next
           Return True
       End Function

       ''' <summary>
       ''' Removes detail rows bottom-up: each detail editor first has its own details cleared, then
       ''' its rows.
       ''' </summary>
       Private Sub DeleteDetailRows(ByVal editor As ITableEditor)
           Dim detailForm As DetailForm
           For Each detailForm In editor.DataForm.DetailForms
               Dim detailEditor As ITableEditor = GetEditor(detailForm)
               If Not detailEditor Is Nothing Then
                   DeleteDetailRows(detailEditor)
                   detailEditor.DeleteAllDetailRows()
               End If
           Next
       End Sub

       ''' <summary>
       ''' Clears details before their own form, passing prepareForCachingForm on to every editor.
       ''' </summary>
       Private Sub ClearData(ByVal form As DataFormBase, ByVal prepareForCachingForm As Boolean)
           For Each detailForm As DetailForm In form.DetailForms
               ClearData(detailForm, prepareForCachingForm)
           Next
           Dim editor As ITableEditor = GetEditor(form)
           If Not editor Is Nothing Then editor.ClearData(prepareForCachingForm)
       End Sub

       ''' <summary>
       ''' Resets every tab control in the window to its first page, children before parents, so a
       ''' reused window opens on its first tabs.
       ''' </summary>
       Private Sub SelectFirstTabInAllRegisters(ByVal control As Control)
           For Each subControl As Control In control.Controls
               SelectFirstTabInAllRegisters(subControl)
           Next
           Dim registerCandidate As DataFormTabs = TryCast(control, DataFormTabs)
           If Not registerCandidate Is Nothing Then
               registerCandidate.SelectFirstTab()
           End If
       End Sub

       ''' <summary>
       ''' Reloads the window while keeping the user's place. The loaded keys and the current key
       ''' are read first, and every editor pushes its current key. After clearing and reloading
       ''' reference data, the master table is loaded in full when nothing was loaded and no row was
       ''' current, or when the table does not expect many rows. Otherwise only the rows shown
       ''' before are redisplayed; for example, three loaded keys in a many-row table give
       ''' DisplayRows over those three. PopPrimaryKeys then returns each editor to its row.
       ''' </summary>
       Private Sub RefreshFormContents()
           Dim preReloadLoadedKeys As Guid() = MasterTableEditor.GetLoadedPrimaryKeys()
           Dim preReloadPrimaryKey As Guid = MasterTableEditor.CurrentPrimaryKey
           PushPrimaryKeys(MasterTableEditor)

           ClearData(myMasterForm, False)
           ReloadReferenceData()
           If (preReloadPrimaryKey = Guid.Empty AndAlso preReloadLoadedKeys.Length = 0) OrElse Not MasterForm.Table.ManyRowsExpected Then

               MasterTableEditor.LoadData()
           Else
               MasterTableEditor.DisplayRows(preReloadLoadedKeys, False)
           End If
           PopPrimaryKeys(MasterTableEditor)
       End Sub

       ''' <summary>
       ''' Sends a row command to the editor that holds focus. Starting at the form's active
       ''' control, it descends through nested container controls until it reaches a positioned
       ''' editor. Returns False when focus is not inside a positioned editor or when the editor
       ''' rejects the command.
       ''' </summary>
       Private Function TryRowCommand(ByVal command As RowCommand) As Boolean
           Dim editorCandidate As Control = Me.ActiveControl
           While Not editorCandidate Is Nothing AndAlso TypeOf editorCandidate Is System.Windows.Forms.ContainerControl AndAlso Not TypeOf editorCandidate Is IPositionedTableEditor
               editorCandidate = CType(editorCandidate, ContainerControl).ActiveControl
           End While
           If Not editorCandidate Is Nothing Then
               Dim positionedEditor As IPositionedTableEditor = TryCast(editorCandidate, IPositionedTableEditor)
               If Not positionedEditor Is Nothing Then
                   Return positionedEditor.TryRowCommand(command)
               End If
           End If
           Return False
       End Function

       ''' <summary>
       ''' Cached text returned by CurrentContentDescription; empty when the master editor has no
       ''' current row.
       ''' </summary>
       Private myCurrentContentDescription As String = String.Empty
       ''' <summary>
       ''' Recomputed when the master key changes, after a save through the row marker and while the
       ''' window is prepared.
       ''' </summary>
       Private Sub UpdateCurrentContentDescription()
           With MasterTableEditor()
               If .CurrentPrimaryKey = Guid.Empty Then
                   myCurrentContentDescription = String.Empty
               Else
                   myCurrentContentDescription = .DataForm.Table.RowDescription(.CurrentPrimaryKey)
               End If
           End With
       End Sub

       ''' <summary>
       ''' Storage key for window appearance, shared by all windows of one master form; for example,
       ''' a master form named Orders gives OrdersAppearance.
       ''' </summary>
       Protected Overrides ReadOnly Property PersistedAppearanceKey() As String
           Get
               Return myMasterForm.Name & "Appearance"
           End Get
       End Property

       ''' <summary>
       ''' Any visibility change, including reuse from the cache, refreshes the marker from the
       ''' current edit state.
       ''' </summary>
       Private Sub MasterFormEditor_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
           SetRowMarkerState()
       End Sub

       ''' <summary>
       ''' Tells the row marker whether focus is inside this window; Leave below resets it.
       ''' </summary>
       Private Sub DatabaseViewForm_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
           cRowMarker.FormHasFocus = True
       End Sub

       Private Sub DatabaseViewForm_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
           cRowMarker.FormHasFocus = False
       End Sub

       ''' <summary>
       ''' Closing first resolves unsaved data; choosing Cancel, or a failed save, keeps the window
       ''' open. A window whose appearance is not persisted closes for real, and the whole cache of
       ''' its master form is disposed. A user close of a persisting window becomes hide-and-cache,
       ''' so the window survives for reuse. Closes for other reasons, such as application exit, go
       ''' through.
       ''' </summary>
       Private Sub DatabaseViewForm_Closing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
           If CheckUnsavedData() Then
               If Not PersistAppearance Then
                   RemoveFormsFromCache(Me.MasterForm)
                   e.Cancel = False
               ElseIf e.CloseReason = CloseReason.UserClosing Then
                   HideAndCacheForm()
                   e.Cancel = True
               Else
                   e.Cancel = False
               End If
           Else
               e.Cancel = True
           End If
       End Sub

       ''' <summary>
       ''' Appearance is stored before hiding; data is then cleared for caching and tabs are reset,
       ''' and only after that is the window pushed, so a reused window comes back empty on its
       ''' first tabs.
       ''' </summary>
       Private Sub HideAndCacheForm()
           StoreAppearance()
           Me.Hide()
           ClearData(myMasterForm, True)
           SelectFirstTabInAllRegisters(Me)
           ' An existing stack is first cleaned of disposed windows at its top; a missing one is
           ' created.
           If myCachedMasterFormEditorsByMasterForm.ContainsKey(myMasterForm) Then
               RemoveDisposedFormsFromCache(myMasterForm)
           Else
               myCachedMasterFormEditorsByMasterForm.Add(myMasterForm, New Stack(Of MasterFormEditor))
           End If
           myCachedMasterFormEditorsByMasterForm(myMasterForm).Push(Me)
       End Sub

       ''' <summary>
       ''' The row marker's save request runs the normal Save command and reports the result back to
       ''' the marker.
       ''' </summary>
       Private Sub cRowMarker_SaveData(ByVal sender As Object, ByVal e As MiraRex.WinForms.Controls.RowMarker.SaveDataEventArgs) Handles cRowMarker.SaveData
           e.SavedSuccessfully = PerformCommand(IDataDocument.DataDocumentCommand.Save, False)
           UpdateCurrentContentDescription()
       End Sub

       Private Sub EditorCheckSavedStateEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
           SetRowMarkerState()
       End Sub

       ''' <summary>
       ''' Any data change marks the window as edited at once, without walking the tree.
       ''' </summary>
       Private Sub EditorDataChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
           cRowMarker.State = RowMarker.RowMarkerState.Edited
       End Sub
       ''' <summary>
       ''' Reloads the details of whichever editor changed rows; the sender is cast to TableEditor.
       ''' </summary>
       Private Sub EditorCurrentPrimaryKeyChangedEventHandler(ByVal sender As Object, ByVal e As IPositionedTableEditor.CurrentPrimaryKeyChangedEventArgs)
           RequeryDetailForms(CType(sender, TableEditor))
       End Sub

       ''' <summary>
       ''' Handles an editor's request to return to the form that opened this one through a
       ''' reference box. It proceeds only when the box still has a handle, its window is a visible
       ''' MDI child of the main form, the box is editable and this window has a positioned master
       ''' editor. The editor containing the box must still show the row it had when this window was
       ''' opened, and this window must have no changes or save them. Then this window closes and
       ''' the box receives the master row that was current here, unless it already holds that key.
       ''' </summary>
       Private Sub EditorReturnToCallingFormEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
           If Not Me.ReferenceFieldReturnInfo Is Nothing Then
               If Not Me.ReferenceFieldReturnInfo.ReferenceBox Is Nothing AndAlso Me.ReferenceFieldReturnInfo.ReferenceBox.IsHandleCreated Then
                   Dim referenceBox As ReferenceBoxBase = Me.ReferenceFieldReturnInfo.ReferenceBox
                   Dim returnPrimaryKey As Guid = Me.ReferenceFieldReturnInfo.PrimaryKey
                   Dim parentForm As System.Windows.Forms.Form = referenceBox.ParentForm
                   If Not parentForm Is Nothing AndAlso parentForm.Visible AndAlso ApplicationCompleter.DefaultApplicationCompleter.MainForm.MdiChildren.Contains(parentForm) AndAlso Not Me.PositionedMasterFormEditor Is Nothing AndAlso Not referenceBox.NoEdit Then
                       Dim c As Control = referenceBox.Parent
                       Dim parentEditor As IPositionedTableEditor
                       ' Read before Close, because closing may hide this window and clear its
                       ' data.
                       Dim currentPrimaryKey As Guid = Me.PositionedMasterFormEditor.CurrentPrimaryKey
                       ' Walks up from the reference box to the nearest positioned editor that
                       ' contains it.
                       While Not c Is Nothing AndAlso Not TypeOf c Is IPositionedTableEditor
                           c = c.Parent
                       End While
                       parentEditor = TryCast(c, IPositionedTableEditor)
                       If Not parentEditor Is Nothing Then
                           If parentEditor.CurrentPrimaryKey = returnPrimaryKey AndAlso (Not HasChanges() OrElse TrySave()) Then
                               Me.Close()
                               If parentForm.WindowState = FormWindowState.Minimized Then
                                   parentForm.WindowState = FormWindowState.Normal
                               End If
                               parentForm.Activate()
                               referenceBox.Focus()
                               If Not currentPrimaryKey.Equals(parentEditor.CurrentRow(referenceBox.Field.Name)) Then
                                   parentEditor.CurrentRow(referenceBox.Field.Name) = currentPrimaryKey
                               End If
                           End If
                           ' Once the box's editor is found, the return info is kept whether or
                           ' not the return took place; it is cleared only when a condition fails
                           ' earlier.
                           Exit Sub
                       End If
                   End If
               End If
               Me.ReferenceFieldReturnInfo = Nothing
           End If
       End Sub

       Private Sub MasterEditorPrimaryKeyChangedEventHandler(ByVal sender As Object, ByVal e As IPositionedTableEditor.CurrentPrimaryKeyChangedEventArgs)
           UpdateCurrentContentDescription()
       End Sub

       ''' <summary>
       ''' Lets an editor ask for validation of the whole window, not just its own rows.
       ''' </summary>
       Private Sub EditorCheckAllDataEventHandler(ByVal sender As Object, ByVal e As ITableEditor.CheckAllDataEventArgs)
           e.AllDataIsValid = CheckCurrentRowDataIsValid()
       End Sub

       ''' <summary>
       ''' Asked by an editor before it deletes its current row. If the delete is allowed, the
       ''' detail rows below that editor are deleted first. If not, focus moves to the detail editor
       ''' that still holds rows, and the user is told which form's data must be deleted first.
       ''' </summary>
       Private Sub EditorRowDeletingEventHandler(ByVal sender As Object, ByVal e As ITableEditor.RowDeletingEventArgs)
           Dim editor As ITableEditor = CType(sender, ITableEditor)
           If IsRowDeletingAllowed(editor, e.ErrorForm) Then
               e.IsDeleteAllowed = True
               DeleteDetailRows(CType(sender, ITableEditor))
           Else
               e.IsDeleteAllowed = False
               Dim remoteEditor As ITableEditor = GetEditor(e.ErrorForm)
               If Not remoteEditor Is Nothing Then
                   Dim remoteControl As Control = CType(remoteEditor, Control)
                   remoteControl.Focus()
                   If TypeOf remoteControl Is IDefaultFocus Then
                       CType(remoteControl, IDefaultFocus).DefaultFocus()
                   End If
               End If
               MessageBox.Show("Dieser Datensatz kann nicht gelöscht werden. Zunächst müssen die Daten in '" & e.ErrorForm.FriendlyName & "' gelöscht werden.", MessageBoxCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
           End If
       End Sub

       ''' <summary>
       ''' Before the master editor loads another row, unsaved data is resolved; refusing keeps the
       ''' current row. When allowed, the marker is set to saved, because the pending edits were
       ''' either saved or cancelled.
       ''' </summary>
       Private Sub MasterFormEditorLoadPrimaryKeyEventHandler(ByVal sender As Object, ByVal e As IPositionedTableEditor.LoadPrimaryKeyEventArgs)
           If CheckUnsavedData() Then
               e.Allowed = True
               cRowMarker.State = RowMarker.RowMarkerState.Saved
           Else
               e.Allowed = False
           End If
       End Sub

       ''' <summary>
       ''' Keyboard row navigation for the focused editor, active only while neither Shift nor Alt
       ''' is held. PageDown and PageUp move to the next or previous row, or with Ctrl to the last
       ''' or first row. Ctrl+N goes to a new row and Ctrl+L removes the current row.
       ''' </summary>
       Private Sub MasterFormEditor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
           If Not (e.Shift Or e.Alt) Then
               Select Case e.KeyCode
                   Case Keys.PageDown
                       If e.Control Then
                           ' Last row
                           e.Handled = TryRowCommand(RowCommand.NavigateToLastRow)
                       Else
                           ' Next row
                           e.Handled = TryRowCommand(RowCommand.NavigateToNextRow)
                       End If
                   Case Keys.PageUp
                       If e.Control Then
                           e.Handled = TryRowCommand(RowCommand.NavigateToFirstRow)
                       Else
                           e.Handled = TryRowCommand(RowCommand.NavigateToPreviousRow)
                       End If
                   Case Keys.N
                       If e.Control Then e.Handled = TryRowCommand(RowCommand.NavigateToNewRow)
                   Case Keys.L
                       If e.Control Then
                           e.Handled = TryRowCommand(RowCommand.RemoveCurrentRow)
                       End If
               End Select
               ' A key the editor accepted is also suppressed; unlisted keys leave Handled False
               ' and pass on normally.
               e.SuppressKeyPress = e.Handled
           End If
       End Sub

#Region "Implementation of IDefaultFocus"
       Public Sub DefaultFocus() Implements IDefaultFocus.DefaultFocus
           MasterTableEditor.DefaultFocus()
       End Sub
#End Region

#Region "Implementation of IDataDocument"

       ''' <summary>
       ''' Reload and Save are always offered; deleting, adding, duplicating and merging depend on
       ''' the master editor, and any other command is unavailable.
       ''' </summary>
       Public ReadOnly Property CommandAvailable(ByVal command As IDataDocument.DataDocumentCommand) As Boolean Implements IDataDocument.CommandAvailable
           Get
               Select Case command
                   Case IDataDocument.DataDocumentCommand.Reload
                       Return True
                   Case IDataDocument.DataDocumentCommand.Save
                       Return True
                   Case IDataDocument.DataDocumentCommand.Delete
                       Return MasterTableEditor().CanDeleteCurrentRow
                   Case IDataDocument.DataDocumentCommand.AddNew
                       Return MasterTableEditor().CanAddNewRow
                   Case IDataDocument.DataDocumentCommand.Duplicate
                       Return MasterTableEditor().CanDuplicateCurrentRow
                   Case IDataDocument.DataDocumentCommand.Merge
                       Return MasterTableEditor().CanDuplicateCurrentRow
                   Case Else
                       Return False
               End Select
           End Get
       End Property

       ''' <summary>
       ''' Runs a command only when CommandAvailable allows it; otherwise it returns False and does
       ''' nothing. Reload and Save return their outcome, and Delete returns True once the row was
       ''' deleted.
       ''' </summary>
       Public Function PerformCommand(ByVal command As IDataDocument.DataDocumentCommand, ByVal askUserFirst As Boolean) As Boolean Implements IDataDocument.PerformCommand

           If CommandAvailable(command) Then
               Select Case command
                   Case IDataDocument.DataDocumentCommand.Reload
                       ' Unsaved data is resolved before reloading, and a refusal returns False.
                       If CheckUnsavedData() Then
                           Try
                               Me.Cursor = Cursors.WaitCursor
                               RefreshFormContents()
                           Finally
                               Me.Cursor = Cursors.Default
                           End Try
                           cRowMarker.State = RowMarker.RowMarkerState.Saved
                           DefaultFocus()
                           Return True
                       Else
                           Return False
                       End If
                   Case IDataDocument.DataDocumentCommand.Save
                       Return TrySave()

                   Case IDataDocument.DataDocumentCommand.Delete
                       ' A table that confirms its deletes asks in its editor, so the user is not
                       ' asked twice.
                       If UserConfirmsCommand(askUserFirst AndAlso Not myMasterForm.Table.ConfirmDelete, "Möchten Sie diesen Datensatz löschen?") Then
                           MasterTableEditor.DeleteCurrentRow()
                           Return True
                       End If
                   Case IDataDocument.DataDocumentCommand.AddNew
                       MasterTableEditor().AddNewRow()
                   Case IDataDocument.DataDocumentCommand.Duplicate
                       ' Duplicating and merging start from a saved row; if the save fails,
                       ' nothing else happens.
                       If TrySave() Then
                           MasterTableEditor().DuplicateCurrentRow()
                       End If
                   Case IDataDocument.DataDocumentCommand.Merge
                       If TrySave() Then
                           MasterTableEditor().MergeCurrentRow()
                       End If
                   Case Else
                       Throw New NotImplementedException()
               End Select
           End If
       End Function

#End Region

       ''' <summary>
       ''' Caption for this window's message boxes: the window title, followed by the MDI parent's
       ''' title when there is a parent with a different title. For example, Orders inside Sales
       ''' gives Orders - Sales.
       ''' </summary>
       Public ReadOnly Property MessageBoxCaption() As String
           Get
               If Me.MdiParent Is Nothing OrElse Me.Text = Me.MdiParent.Text Then
                   Return Me.Text
               Else
                   Return Me.Text & " - " & Me.MdiParent.Text
               End If
           End Get
       End Property

	''' <summary>
	''' Refreshes the row marker after the master editor has moved.
	''' </summary>
	Public Function DisplayRow(ByVal primaryKey As Guid, ByVal displayNotFoundError As Boolean) As Boolean
		DisplayRow = MasterTableEditor.DisplayRow(primaryKey, displayNotFoundError)
		SetRowMarkerState()
	End Function

	Public Function DisplayRows(ByVal primaryKeys() As Guid, ByVal displayNotFoundError As Boolean) As Boolean
		DisplayRows = MasterTableEditor.DisplayRows(primaryKeys, displayNotFoundError)
		SetRowMarkerState()
	End Function

       Public ReadOnly Property ContainsPrimaryKey(ByVal primaryKey As Guid) As Boolean
           Get
               Return MasterTableEditor.ContainsPrimaryKey(primaryKey)
           End Get
       End Property

	Public Sub AddNewRow()
		MasterTableEditor.AddNewRow()
	End Sub

	Public ReadOnly Property MasterForm() As MasterForm
		Get
			Return myMasterForm
		End Get
	End Property

	#End Region

	#Region "Resizing"

	''' <summary>
	''' Window height the content needs: the non-client height, Height minus ClientSize.Height, plus
	''' the preferred height of the main panel's first control, which must implement IPreferredSize.
	''' For example, Height 500 with a client height of 460 and content of 300 gives 340. With
	''' realize True, the child is asked to apply its size and the window height is set as well.
	''' </summary>
	Public ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredHeight
		Get
               Dim height As Integer = Me.Height - Me.ClientSize.Height
			If cMainPanel.Controls.Count > 0 Then
				height += CType(cMainPanel.Controls(0), IPreferredSize).PreferredHeight(realize)
			End If
			If realize Then Me.Height = height
               Return height
		End Get
	End Property

	''' <summary>
	''' Built the same way as the height, with the row marker's width added beside the content; for
	''' example, a border of 16, a marker of 20 and content of 400 give 436.
	''' </summary>
	Public ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer Implements IPreferredSize.PreferredWidth
		Get
               Dim width As Integer = cRowMarker.Width + Me.Width - Me.ClientSize.Width
               If cMainPanel.Controls.Count > 0 Then width += CType(cMainPanel.Controls(0), IPreferredSize).PreferredWidth(realize)
               If realize Then Me.Width = width
               Return width
		End Get
	End Property

	#End Region

	#Region "Implementation of ICurrentContentDescriber"

       ''' <summary>
       ''' Ends current edits before asking the tree for changes, so values still in controls count.
       ''' </summary>
       Public Function HasChanges() As Boolean
           EndCurrentEdit()
           Return HasChanges(myMasterForm)
       End Function

       ''' <summary>
       ''' Flushes the shared reference data cache once, then has every editor, detail editors
       ''' included, reload its reference data.
       ''' </summary>
       Public Sub ReloadReferenceData() Implements IDataDocument.ReloadReferenceData
           ReferenceDataCache.Flush()
           For Each editor As ITableEditor In myEditorsByDataForm.Values
               editor.ReloadReferenceData()
           Next
       End Sub

       Public ReadOnly Property CurrentContentDescription() As String Implements ICurrentContentDescriber.CurrentContentDescription
           Get
               Return myCurrentContentDescription
           End Get
       End Property

       #End Region

       ''' <summary>
       ''' Indexing the dictionary throws KeyNotFoundException when the master form got no editor,
       ''' whereas GetEditor returns Nothing.
       ''' </summary>
       Public ReadOnly Property MasterEditor() As ITableEditor
           Get
               Return myEditorsByDataForm.Item(myMasterForm)
           End Get
       End Property

       ''' <summary>
       ''' Nothing when the master editor is not positioned.
       ''' </summary>
       Public ReadOnly Property PositionedMasterFormEditor() As IPositionedTableEditor
           Get
               Return TryCast(MasterEditor, IPositionedTableEditor)
           End Get
       End Property

       ''' <summary>
       ''' Kept on the positioned master editor, not on the window, so both accessors need a
       ''' positioned master editor.
       ''' </summary>
       Public Property ReferenceFieldReturnInfo() As ReferenceFieldReturnInfo
           Get
               Return PositionedMasterFormEditor.ReferenceFieldReturnInfo
           End Get
           Set(ByVal value As ReferenceFieldReturnInfo)
               PositionedMasterFormEditor.ReferenceFieldReturnInfo = value
           End Set
       End Property

   End Class
