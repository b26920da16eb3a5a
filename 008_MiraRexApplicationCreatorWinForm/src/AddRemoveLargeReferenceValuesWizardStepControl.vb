' A wizard step page where the user builds a list of referenced rows, adds them through a search
' dialog or a key-getter hint, removes them, filters them by typed words and runs table actions on
' the selected entry. Assigning WizardStep binds the step's Data list to the list box, builds the
' action menu and refreshes the view. Each change to the data or the filter then goes through
' UpdateList or Filter, and both re-run EnableButtons. The filter words are kept in a shared field
' that the per-item predicate reads. The arguments for a table action are built when its menu
' opens and used later when an item is clicked.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.Resources
Imports MiraRex.ApplicationCreator.ApplicationCompleterEngine
Imports System.Collections.Generic
Imports MiraRex.WinForms.StandardForms
Imports System.ComponentModel
Imports MiraRex.Utilities.Collections
Imports MiraRex.WinForms.Controls

Public Class AddRemoveLargeReferenceValuesWizardStepControl
    Inherits WizardStepControlWithShortcutGeneratorBase

    Private myWizardStep As AddRemoveLargeReferenceValuesWizardStep

    Private mySelectedRowTableActionArgs As TableActionArgs
    Private myFilterWords As New List(Of String)

    Public Overrides Property WizardStep() As WizardStepBase
        Get
            Return Me.myWizardStep
        End Get
        Set(ByVal value As WizardStepBase)
            ' DirectCast throws if the step is of another type; Nothing is accepted and leaves the
            ' control unbound.
            myWizardStep = DirectCast(value, AddRemoveLargeReferenceValuesWizardStep)

            If Not Me.myWizardStep Is Nothing Then
                Me.CtlListBindingSource.DataSource = New FilteringEnumerable(Of TextBooleanPair)(Me.myWizardStep.Data, AddressOf Filter)

                VisualStyleForm.ScaleControlToScaleFactor(Me)
                PopulateTableActions()
                UpdateList()
            End If
        End Set
    End Property

    Private Sub PopulateTableActions()
        For Each tableAction In Me.myWizardStep.Table.TableActions
            ' Actions flagged RowInAddRemoveList or DontShowInAddRemoveList are left out of this
            ' menu.
            If Not tableAction.AreOptionsSet(TableActionOptions.RowInAddRemoveList) AndAlso Not tableAction.AreOptionsSet(TableActionOptions.DontShowInAddRemoveList) Then
                ' Ampersands are doubled so they show as literal characters instead of mnemonics,
                ' and "..." marks actions that open a form.
                CtlTableActions.MenuItems.Add( _
                    New TableActionToolStripMenuItem( _
                        tableAction.FriendlyName.Replace("&", "&&") & If(tableAction.AreOptionsSet(TableActionOptions.WillOpenForm), "...", String.Empty), _
                        AddressOf TableActionHandler, _
                        "TableAction" & tableAction.Name, _
                        tableAction _
                    ) _
                )
            End If
        Next
        ' With no eligible actions the menu button is hidden, and EnableButtons then leaves it
        ' alone.
        Me.CtlTableActions.Visible = Me.CtlTableActions.MenuItems.Count > 0
    End Sub


    Private Class TableActionToolStripMenuItem
        Inherits ToolStripMenuItem

        Public Sub New(ByVal text As String, ByVal onClick As EventHandler, ByVal name As String, ByVal tableAction As TableActionBase)
            MyBase.New(text, Nothing, onClick, name)

            If tableAction Is Nothing Then Throw New ArgumentNullException("tableAction")
            Me._TableAction = tableAction
        End Sub

        Public ReadOnly Property TableAction As TableActionBase

    End Class


    Private Sub TableActionHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim eventTableAction = DirectCast(sender, TableActionToolStripMenuItem).TableAction
        ' OrElse skips the confirmation prompt entirely for actions not marked AskBeforeInvocation.
        If Not eventTableAction.AreOptionsSet(TableActionOptions.AskBeforeInvocation) OrElse (MessageBox.Show(Me, eventTableAction.FriendlyName + " ausführen?", Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.OK) Then
            ' The arguments come from the last time the menu was opened; items are only enabled
            ' when those arguments are not Nothing.
            eventTableAction.Action(mySelectedRowTableActionArgs)
            If eventTableAction.AreOptionsSet(TableActionOptions.RefreshFormAfterExecution) Then UpdateList()
        End If
    End Sub

    Private Sub EnableButtons()
        ' SelectedIndex is -1 when nothing is selected, so removal and table actions both need a
        ' selected entry.
        Dim remove = CtlList.SelectedIndex >= 0
        Me.CtlRemove.Enabled = remove

        If Me.CtlTableActions.Visible Then
            Me.CtlTableActions.Enabled = Me.CtlRemove.Enabled
        End If
    End Sub

    Private Sub UpdateList()
        Filter()

        ' The count shows every entry in Data, not only those passing the current filter.
        Me.CtlCount.Text = String.Format("{0:N0} gewählt", Me.myWizardStep.Data.Count)

        EnableButtons()
    End Sub

    Private Sub SetupFilter()
        ' For more than 100 entries, turning the timer off and on restarts its interval, so
        ' filtering waits until typing pauses; smaller lists are filtered at once.
        If Me.myWizardStep.Data.Count > 100 Then
            CTimer.Enabled = False
            CTimer.Enabled = True
        Else
            Filter()
        End If
    End Sub

    Private Sub Filter()
        ' The words must be stored before the list is rebuilt because the predicate reads this
        ' field. For example, "  foo bar foo" becomes FOO and BAR, and empty text gives no words.
        myFilterWords = Me.CFilterText.Text.ToString().Trim().ToUpper().Split(" "c).Where(Function(text As String) text.Length > 0).Distinct().ToList()

        ' Copying into a List gives the binding source a fixed snapshot instead of a lazy view
        ' over Data.
        Dim filtered = New List(Of TextBooleanPair)(New FilteringEnumerable(Of TextBooleanPair)(Me.myWizardStep.Data, AddressOf Filter))
        Me.CtlListBindingSource.DataSource = filtered

        EnableButtons()
    End Sub

    ''' <summary>
    ''' An item passes only if its upper-cased text contains every word, in any order. With FOO and
    ''' BAR, "FOOBAR 1" passes and "FOO 1" fails. With no words, every item passes.
    ''' </summary>
    Private Function Filter(ByVal item As TextBooleanPair) As Boolean
        Dim text As String = item.Text.ToUpper()

        For Each word In Me.myFilterWords
            If Not text.Contains(word) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Function SearchPrimaryKeysToAdd(ByVal table As Table) As Guid()
        Dim foundResult = FindDialog.FindAllPrimaryKeys(ApplicationCompleter.DefaultApplicationCompleter, table, False)
        ' Any result other than KeyFound, such as a cancelled dialog, yields Nothing, which
        ' CtlAdd_Click treats as nothing to add.
        If foundResult.ResultType = FindResult.FindResultType.KeyFound Then
            Return foundResult.GetAllFoundPrimaryKeys()
        Else
            Return Nothing
        End If
    End Function

    Private Sub CtlAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtlAdd.Click
        Dim field = DirectCast(myWizardStep.Template, FieldTypes.ReferenceField)

        Dim keysToAdd() As Guid
        ' A getter hint on the field replaces the find dialog. It returns at most one key, and
        ' Guid.Empty means none was chosen.
        Dim getterHint = field.Hints.FindFirst(Of Hints.ReferenceFieldPrimaryKeyGetterHint)()
        If getterHint Is Nothing Then
            keysToAdd = SearchPrimaryKeysToAdd(field.MasterTable)
        Else
            Dim searchedKey = getterHint.PrimaryKeySearcher.SearchPrimaryKey(New SearchPrimaryKeyArgs(Me.myWizardStep.Table))
            If searchedKey = Guid.Empty Then
                keysToAdd = Nothing
            Else
                keysToAdd = New Guid() {searchedKey}
            End If
        End If

        If Not keysToAdd Is Nothing AndAlso keysToAdd.Length > 0 Then
            For Each primaryKey In keysToAdd
                Dim validationInformation = field.GetValueErrorMessage(primaryKey)
                ' An empty message means the key is valid. Keys whose tag is already in Data are
                ' skipped quietly, so there are no duplicates.
                If validationInformation.Length = 0 Then
                    If Not Me.myWizardStep.Data.ContainsTag(primaryKey) Then
                        Me.myWizardStep.Data.Add(New AddRemoveValuesWizardStepEntry(primaryKey, field.MasterTable.RowDescription(primaryKey)))
                    End If
                ElseIf System.Windows.Forms.MessageBox.Show(Me, validationInformation, "Hinzufügen nicht möglich", MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.Cancel Then
                    ' OK on the error message moves on to the next key. Cancel drops the remaining
                    ' keys, but those already added stay.
                    Exit For
                End If
            Next

            UpdateList()
        End If
    End Sub

    Private ReadOnly Property SelectedEntry As AddRemoveValuesWizardStepEntry
        Get
            ' Nothing when no item is selected.
            Return CType(Me.CtlList.SelectedItem, AddRemoveValuesWizardStepEntry)
        End Get
    End Property

    Private Sub CtlRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CtlRemove.Click
        ' The Remove button is only enabled while an entry is selected, so SelectedEntry is set
        ' here.
        Me.myWizardStep.Data.Remove(Me.SelectedEntry)
        UpdateList()
    End Sub

    Private Sub CtlList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CtlList.SelectedIndexChanged
        EnableButtons()
    End Sub

    ' Ruft auf, wenn Initialization abgeschlossen, so Controls nachinitialized werden kann
    Public Overrides Sub CompleteInitialization()
    End Sub

    Private Sub CClearFilter_Click(sender As System.Object, e As System.EventArgs) Handles CClearFilter.Click
        ' Clearing the text raises TextChanged, which re-applies the now empty filter.
        CFilterText.Text = String.Empty
        CFilterText.Focus()
    End Sub

    Private Sub CtlTableActions_ButtonMenuDropDown(sender As Object, e As EventArgs) Handles CtlTableActions.ButtonMenuDropDown
        Dim table = myWizardStep.Table

        Dim selected = Me.SelectedEntry
        ' The arguments are reset on each opening so an old row is never reused. They stay Nothing
        ' if there is no selection or the entry's Guid tag matches no row.
        mySelectedRowTableActionArgs = Nothing
        If Not selected Is Nothing Then
            Dim tableAccessor As New DataAccessorTypes.TableAccessor(table)
            Dim row = tableAccessor.FindRow(CType(selected.Tag, Guid))
            If Not row Is Nothing Then
                mySelectedRowTableActionArgs = New TableActionArgs(table, row, Nothing, Nothing, tableAccessor)
            End If
        End If

        For Each item As TableActionToolStripMenuItem In CtlTableActions.MenuItems
            ' An item is enabled only when a row was found and the action both can and may be
            ' offered for it.
            item.Enabled = Not mySelectedRowTableActionArgs Is Nothing AndAlso _
                           item.TableAction.CanOffer(mySelectedRowTableActionArgs) AndAlso _
                           item.TableAction.MayOffer(mySelectedRowTableActionArgs)
        Next
    End Sub

    Private Sub CFilterText_TextChanged(sender As System.Object, e As System.EventArgs) Handles CFilterText.TextChanged
        SetupFilter()
    End Sub

    Private Sub CTimer_Tick(sender As System.Object, e As System.EventArgs) Handles CTimer.Tick
        ' Turning the timer off first makes each restart in SetupFilter fire only once.
        CTimer.Enabled = False
        Filter()
    End Sub
End Class
