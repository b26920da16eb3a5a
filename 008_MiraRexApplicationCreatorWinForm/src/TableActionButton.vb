' Provides a drop-down button that lists the actions a table allows for the current row and runs
' the chosen one. SetInfo must be called before the menu is first opened, because both event
' handlers use the stored table, forms and editor without checks. Opening the menu rebuilds the
' items from the currently allowed actions and keeps that array, so a clicked item index maps back
' to its action. A click may ask for confirmation and save pending changes before running the
' action, then reloads the master editor when the action changed data or asks for a refresh.
Imports MiraRex.ApplicationCreator.WinForms.TableActions
Imports MiraRex.WinForms.Controls
Imports System.Windows.Forms

''' <summary>
''' Ein <see cref="ButtonMenu"/>, das die Aktionen für eine Tabelle an einer bestimmten Position darstellt.
''' </summary>
Public Class TableActionButton
    Inherits ButtonMenu

    Dim myTable As Table
    Dim myMasterForm As MasterForm
    Dim myMasterEditor As MasterFormEditor
    Dim myForm As DataFormBase
    Dim myEditor As IPositionedTableEditor
    ''' <summary>
    ''' Filled on every drop-down and indexed by the clicked menu item, so it must match MenuItems
    ''' one to one.
    ''' </summary>
    Dim myButtonActions As TableActionBase()

    Public Sub New()
        Text = "Aktion"
    End Sub

    Public Sub SetInfo(ByVal table As Table, ByVal masterForm As MasterForm, ByVal masterEditor As MasterFormEditor, ByVal form As DataFormBase, ByVal editor As IPositionedTableEditor)
        If table Is Nothing Then Throw New ArgumentNullException("table")
        If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
        If masterEditor Is Nothing Then Throw New ArgumentNullException("masterEditor")
        If form Is Nothing Then Throw New ArgumentNullException("form")
        If editor Is Nothing Then Throw New ArgumentNullException("editor")

        myTable = table
        myMasterForm = masterForm
        myMasterEditor = masterEditor
        myForm = form
        myEditor = editor
    End Sub

    Private Sub TableActionButton_ButtonMenuDropDown(sender As Object, e As EventArgs) Handles MyBase.ButtonMenuDropDown
        Dim args As New TableActionArgs(myTable, myEditor.CurrentRow, myMasterForm, myForm, myEditor.Accessor)
        ' The allowed actions are computed again each time, so the menu follows the current row
        ' and state.
        myButtonActions = myTable.TableActions.GetAllowedActions(args, True)

        MenuItems.Clear()

        For Each action As TableActionBase In myButtonActions
            Dim name As String = action.FriendlyName
            If action.AreOptionsSet(TableActionOptions.WillOpenForm) Then
                ' Actions that open a form get "..." appended, for example "Copy" becomes
                ' "Copy...".
                name = name & "..."
            End If
            Dim item As New ToolStripMenuItem(name)
            MenuItems.Add(item)

            ' Actions that are allowed but cannot be offered now stay visible and are disabled.
            item.Enabled = action.CanOffer(args)
        Next
    End Sub

    Private Sub TableActionButton_ButtonMenuItemClicked(sender As Object, e As ButtonMenuItemClickedEventArgs) Handles MyBase.ButtonMenuItemClicked
        Dim action As TableActionBase = myButtonActions(e.Index)

        If action.AreOptionsSet(TableActionOptions.AskBeforeInvocation) Then
            ' Any answer other than OK cancels the action.
            If Windows.Forms.MessageBox.Show(Me, action.FriendlyName & " ausführen?", Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
        End If

        If action.AreOptionsSet(TableActionOptions.SaveBeforeInvocation) _
          AndAlso myMasterEditor.HasChanges Then
            ' If saving fails or is cancelled, the action is not run.
            If Not myMasterEditor.PerformCommand(IDataDocument.DataDocumentCommand.Save, False) Then
                Exit Sub
            End If
        End If

        ' The list is cleared first so its count afterwards reflects only tables changed during
        ' this action.
        myEditor.Accessor.TablesModifiedByBusinessRules.Clear()

        ' The arguments are built again here rather than reused from the drop-down, so they hold
        ' the current row after any save.
        Dim args As New TableActionArgs(myTable, myEditor.CurrentRow, myMasterForm, myForm, myEditor.Accessor)
        action.Action(args)

        ' If business rules changed any tables, the editor reloads and rechecks the current row.
        ' Only otherwise does RefreshFormAfterExecution cause a reload. Reload results are ignored.
        If myEditor.Accessor.TablesModifiedByBusinessRules.Count > 0 Then
            myMasterEditor.PerformCommand(IDataDocument.DataDocumentCommand.Reload, False)
            myEditor.CheckCurrentRowDataIsValid()
        ElseIf action.AreOptionsSet(TableActionOptions.RefreshFormAfterExecution) Then
            myMasterEditor.PerformCommand(IDataDocument.DataDocumentCommand.Reload, False)
        End If

    End Sub

End Class
