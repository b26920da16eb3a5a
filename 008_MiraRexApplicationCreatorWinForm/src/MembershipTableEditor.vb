' Lets the user link and unlink the record being edited with rows of another table through a
' membership table that has two reference fields. The UI is a list of non-members, Add and Remove
' buttons, and a list of members. The constructor picks the reference field that does not point
' back to the detail form's record. FillListBoxes then splits every row of that field's table into
' members and non-members by comparing keys with the loaded link rows. AddMember and RemoveMember
' insert or delete a link row, refill both lists and restore a selection, while the key lists stay
' parallel to the list box items.
Option Strict On
Option Explicit On


Imports System.Collections.Specialized
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.WinForms.Controls
Imports MiraRex.WinForms.StandardForms

Public Class MembershipTableEditor
    Inherits TableEditorBase
    Implements IReferenceControl, IDefaultFocus

    Public Sub New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' A button is enabled only when its source list has a selection and the user holds the
    ''' matching insert or delete right on the first table.
    ''' </summary>
    Private Sub EnableButtons()
        cButtonAdd.Enabled = cListNonmembers.SelectedIndex >= 0 And CurrentUserPermissions.IsGranted(Operations.InsertIntoFirstTable)
        cButtonRemove.Enabled = cListMembers.SelectedIndex >= 0 And CurrentUserPermissions.IsGranted(Operations.DeleteFromFirstTable)
    End Sub

    Private Class GuidCollection
        Inherits List(Of Guid)
    End Class

    ''' <summary>
    ''' These lists run parallel to the items of cListNonmembers and cListMembers, so index n holds
    ''' the key of the row shown at item n. Only FillListBoxes clears and fills them.
    ''' </summary>
    Private nonMemberKeys As New GuidCollection
    Private memberKeys As New GuidCollection

    ''' <summary>
    ''' Rebuilds both key lists and both list boxes from scratch. Column 0 of each reference-data
    ''' row is taken as its Guid key. A row counts as a member if any row in the default view of the
    ''' first loaded data table holds that key in the data source field. A DataView's default filter
    ''' shows current rows only, so a link row marked deleted no longer makes its target a member.
    ''' </summary>
    Public Sub FillListBoxes()

        nonMemberKeys.Clear()
        Dim nonmemberTexts As New StringCollection
        memberKeys.Clear()
        Dim memberTexts As New StringCollection
        Dim correspondingFieldName As String = myDataSourceField.Name
        Dim dataSourceTable As Table = myDataSourceField.MasterTable

        ' Schleife über alle in der Tabelle vorhandenen Reihen
        For Each dr As DataRow In ReferenceDataCache.GetReferenceData(dataSourceTable).Rows
            Dim isNonMember As Boolean = True

            Dim referenced As Guid = CType(dr(0), Guid)
            ' Überprüft ob die Reihe schon Mitglied ist
            For Each drv As DataRowView In DataAccessor.Data.Tables(0).DefaultView

                ' Guid.Equals on the boxed column value is False for DBNull, so a link row without
                ' a target never matches.
                If referenced.Equals(drv(correspondingFieldName)) Then

                    ' Falls der Eintrag Mitglied ist
                    memberKeys.Add(referenced)
                    memberTexts.Add(dataSourceTable.RowDescriptionByReferenceView(dr, Nothing))


                    isNonMember = False
                    Exit For
                End If
            Next drv

            If isNonMember Then
                ' Falls der Eintrag nicht Mitglied ist
                nonMemberKeys.Add(referenced)
                nonmemberTexts.Add(dataSourceTable.RowDescriptionByReferenceView(dr, Nothing))
            End If
        Next dr

        cListNonmembers.DataSource = nonmemberTexts
        If nonmemberTexts.Count > 0 Then cListNonmembers.SelectedIndex = 0
        cListMembers.DataSource = memberTexts
        If memberTexts.Count > 0 Then cListMembers.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Adds the selected non-member as a member. It creates a link row whose detail reference holds
    ''' the current detail value and whose data source field holds the chosen key. Nothing happens
    ''' without a selection or the insert right, or when OnCheckAllData reports invalid data.
    ''' </summary>
    Private Sub AddMember()
        If cListNonmembers.SelectedIndex >= 0 And _
            CurrentUserPermissions.IsGranted(Operations.InsertIntoFirstTable) Then

            Dim checkArgs As New ITableEditor.CheckAllDataEventArgs
            OnCheckAllData(checkArgs)

            If checkArgs.AllDataIsValid Then

                ' The index is saved now because FillListBoxes later rebuilds the lists and
                ' changes the selection.
                Dim i As Integer = cListNonmembers.SelectedIndex
                Dim key As Guid = nonMemberKeys.Item(i)

                Dim newRow As DataRow = DataAccessor.AddNewRow(DataForm.View.ViewParts(0), _
                    DetailReferenceField, DetailReferenceValue)
                newRow.Item(myDataSourceField.Name) = key

                ' Only a Warning asks the user, showing the row error; an error only shows it. After
                ' an error or a cancel the new row is removed again so no pending link is left behind.
                Dim checkResult As DataCheckResult = DataAccessor.CheckRowDataIsValid(newRow, True, DataAccessor.DefaultTransaction)
                If checkResult <> DataCheckResult.ErrorInData AndAlso (checkResult <> DataCheckResult.Warning OrElse _
                    DataAccessor.QueryConfirmation(newRow.RowError & Environment.NewLine & _
                    Environment.NewLine & "Möchten Sie trotzdem fortfahren?", _
                    IUserInterfaceConnector.ConfirmationStyle.OKCancel)) Then

                    FillListBoxes()

                    ' The added item has left the non-member list, so the same index now shows the
                    ' next entry, or the previous one if the last entry was added. Example: with
                    ' non-members A, B, C and i = 2, only A and B remain; 2 is not below the count
                    ' of 2, so index 1 (B) is selected. Adding the only entry gives i - 1 = -1.
                    If nonMemberKeys.Count > i Then
                        cListNonmembers.SelectedIndex = i
                    Else
                        cListNonmembers.SelectedIndex = i - 1
                    End If

                    ' The new member is found by key because the member list follows the order of
                    ' the reference data, not the order of adding.
                    cListMembers.SelectedIndex = memberKeys.IndexOf(key)

                    OnDataChanged(System.EventArgs.Empty)
                Else
                    If checkResult = DataCheckResult.ErrorInData Then MessageBox.Show(ParentForm, newRow.RowError, DataForm.Table.FriendlyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    DataAccessor.FirstTable.Rows.Remove(newRow)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Removes the selected member by deleting the first link row in the default view whose data
    ''' source field holds its key. This happens only after OnRowDeleting has allowed it. Key and
    ''' index are read before FillListBoxes rebuilds the lists.
    ''' </summary>
    Private Sub RemoveMember()
        If cListMembers.SelectedIndex >= 0 And _
            CurrentUserPermissions.IsGranted(Operations.DeleteFromFirstTable) Then

            Dim deletingArgs As New ITableEditor.RowDeletingEventArgs
            OnRowDeleting(deletingArgs)
            If deletingArgs.IsDeleteAllowed Then

                Dim memberKey As Guid = memberKeys.Item(cListMembers.SelectedIndex)
                Dim correspondingFieldName As String = myDataSourceField.Name

                Dim i As Integer = cListMembers.SelectedIndex

                For Each drv As DataRowView In DataAccessor.Data.Tables(0).DefaultView
                    ' Überprüft ob die Reihe schon Mitglied ist
                    If memberKey.Equals(drv.Row.Item(correspondingFieldName)) Then

                        ' Delete marks a loaded row as deleted, or drops a row added since the
                        ' last accept. Either way the default view and the next FillListBoxes no
                        ' longer see it. Only the first matching link row is deleted.
                        drv.Row.Delete()

                        Exit For
                    End If
                Next

                FillListBoxes()
                ' The removed key is now a non-member and becomes the selection there. Members use
                ' the same index rule as AddMember: removing the last of three members selects
                ' index 1.
                cListNonmembers.SelectedIndex = nonMemberKeys.IndexOf(memberKey)
                If memberKeys.Count > i Then
                    cListMembers.SelectedIndex = i
                Else
                    cListMembers.SelectedIndex = i - 1
                End If

                OnDataChanged(System.EventArgs.Empty)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the master form of the other table at the given key. The Browse handlers pass
    ''' Guid.Empty when their list has no selection.
    ''' </summary>
    Private Sub Browse(ByVal key As Guid)
        ApplicationCompleter.ShowDatabaseForm(myDataSourceField.MasterTable.MasterForm, key)
    End Sub

    ''' <summary>
    ''' Gibt an, ob der Table für ein MembershipEditor verwendet werden kann
    ''' MembershipTable mit zwei ReferenceFields verwendet werden kann.
    ''' </summary>
    ''' <param name="Table">Der ApplicationCreator-Table der benutzt werden soll</param>
    ''' <returns><code>True</code>, wenn der Table für ein MembershipEditor verwendet werden kann</returns>
    Public Overloads Shared Function IsUsable(ByVal table As Table) As Boolean
        ' Counts the non-system fields. Each must be a ReferenceField, and a third reference field
        ' or any other field type returns False at once. Example: a MembershipTable with two
        ' reference fields plus system fields ends with i = 2 and True; with one reference field,
        ' i = 1 gives False.
        If TypeOf table Is MembershipTable Then
            Dim i As Integer

            For Each f As Field In table.Fields
                If Not f.IsSystemField Then
                    If TypeOf f Is ReferenceField Then
                        If i < 2 Then
                            i += 1
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Next

            Return i = 2
        Else
            Return False
        End If
    End Function

#Region "Eigenschaften"


    ''' <summary>
    ''' This is the membership table's reference field pointing to the other table. Its MasterTable
    ''' supplies the rows of both lists and the form used for browsing.
    ''' </summary>
    Protected myDataSourceField As ReferenceField

#End Region

#Region " Constructor "

    ''' <param name="parentIsTabPage">Gibt an, ob der Editor auf einer <see cref="TabPageEx"/> angezeigt werden 
    ''' soll. Ist dieser Parameter <code>True</code>, so wird kein Rahmen für den Editor gezeichnet, da die 
    ''' <see cref="TabPageEx"/> bereits über einen Rahmen verfügt.</param>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="parentIs")> _
    Public Sub New(ByVal applicationCompleter As ApplicationCompleter, _
    ByVal dataForm As DetailForm, _
    ByVal shortcutGenerator As MiraRex.WinForms.StandardForms.ShortcutGenerator, _
    ByVal parentIsTabPage As Boolean)

        MyBase.New(applicationCompleter, dataForm)
        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie die Initialisierung nach dem Aufruf von InitializeComponent() hinzu.

        If Not IsUsable(dataForm.Table) Then _
            Throw New ArgumentException("MembershipEditor kann nur für standardmäßige MembershipTables genutzt werden.")

        ' The IsUsable check above has already confirmed a MembershipTable, so DirectCast cannot
        ' fail here.
        Dim masterTable As MembershipTable = DirectCast(dataForm.Table, MembershipTable)

        ' The form's ReferenceField ties the link rows to the record being edited, so the other of
        ' the two fields becomes the data source field. Any form field other than ReferenceField1
        ' leads to ReferenceField1.
        If dataForm.ReferenceField Is masterTable.ReferenceField1 Then
            myDataSourceField = masterTable.ReferenceField2
        Else
            myDataSourceField = masterTable.ReferenceField1
        End If

        masterTable = Nothing

        If parentIsTabPage Then
            cMainPanel.BorderStyle = BorderStyle.None
        Else
            cMainPanel.BorderStyle = BorderStyle.Fixed3D
        End If

        cListNonmembers.Text = myDataSourceField.MasterTable.FriendlyName & ":"
        cListMembers.Text = dataForm.FriendlyName & ":"

        shortcutGenerator.Add(cListNonmembers)
        shortcutGenerator.Add(cButtonAdd)
        shortcutGenerator.Add(cButtonRemove)
        shortcutGenerator.Add(cListMembers)

        applicationCompleter.DataChangeNotifier.RegisterForChanges(Me)

        VisualStyleForm.ScaleControlToScaleFactor(Me)

        ' Confirmation requests that DataAccessor raises through UIQueryConfirmation are shown as
        ' message boxes by UIQueryConfirmationHandler.
        AddHandler DataAccessor.UIQueryConfirmation, AddressOf UIQueryConfirmationHandler
    End Sub

#End Region


    ''' <summary>
    ''' Starts from 200 pixels, adds the 3D border when the panel draws one, then scales for the
    ''' user's display setting. With realize set, the control also takes that height.
    ''' </summary>
    Public Overrides ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer
        Get
            Dim h As Integer

            If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
                h = 200 + SystemInformation.Border3DSize.Height
            Else
                h = 200
            End If

            h = VisualStyleForm.ScaleForUser(h)

            If realize Then Me.Height = h
            Return h
        End Get
    End Property

    ''' <summary>
    ''' Follows the same rule as PreferredHeight with a base width of 448. The border allowance
    ''' added here is Border3DSize.Height.
    ''' </summary>
    Public Overrides ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer
        Get
            Dim w As Integer

            If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
                w = 448 + SystemInformation.Border3DSize.Height
            Else
                w = 448
            End If

            w = VisualStyleForm.ScaleForUser(w)

            If realize Then Me.Width = w
            Return w
        End Get
    End Property

#Region "Daten laden"
    ''' <summary>
    ''' FillListBoxes reads DataAccessor.Data, so it runs after the base load for the given key.
    ''' </summary>
    Public Overrides Sub LoadDetailData(ByVal foreignKey As Guid)
        MyBase.LoadDetailData(foreignKey)
        FillListBoxes()
    End Sub
#End Region

#Region "IReferenceControl"
    Public ReadOnly Property MasterTable() As Table Implements IReferenceControl.MasterTable
        Get
            Return myDataSourceField.MasterTable
        End Get
    End Property

    ''' <summary>
    ''' Both this override and the IReferenceControl implementation rebuild the lists, because the
    ''' non-member list comes from the other table's reference data.
    ''' </summary>
    Public Overrides Sub ReloadReferenceData()
        FillListBoxes()
    End Sub
#End Region

#Region "IDefaultFocus"
    Public Sub DefaultFocus() Implements IDefaultFocus.DefaultFocus
        cListMembers.Focus()
    End Sub

    Private Sub IReferenceControl_ReloadReferenceData() Implements IReferenceControl.ReloadReferenceData
        FillListBoxes()
    End Sub
#End Region

#Region "Results"
    ''' <summary>
    ''' Lays out two equal-width lists with an 8-pixel margin at each edge and the buttons in the
    ''' gap between them. Example without border, width 448, a 32-pixel button and a RightListMargin
    ''' of 0: each list is (448 - 16 - 32) \ 2 = 200 wide. The left list spans 8 to 208, the buttons
    ''' start at 208, and the right list starts at 448 - 8 - 200 = 240, just after the buttons.
    ''' </summary>
    Private Sub MembershipEditor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Me.SuspendLayout()

        Dim borderWidth, borderHeight As Integer

        If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
            borderWidth = SystemInformation.Border3DSize.Width
            borderHeight = SystemInformation.Border3DSize.Height
        Else
            borderWidth = 0
            borderHeight = 0
        End If


        cListNonmembers.Left = 8 + borderWidth
        cListNonmembers.Top = 8 + borderHeight

        cListNonmembers.Width = (Me.Width - 2 * borderWidth - 16 - cButtonAdd.Width - cListNonmembers.RightListMargin) \ 2
        cListNonmembers.Height = Me.Height - 2 * borderHeight - 16

        cButtonAdd.Left = cListNonmembers.Left + cListNonmembers.Width
        ' Centres both buttons and their 8-pixel gap vertically within the part of the list below
        ' TopAlignment.
        cButtonAdd.Top = cListNonmembers.Top + cListNonmembers.TopAlignment + (cListNonmembers.Height - cListNonmembers.TopAlignment - 2 * cButtonAdd.Height - 8) \ 2

        cButtonRemove.Left = cButtonAdd.Left
        cButtonRemove.Top = cButtonAdd.Top + cButtonAdd.Height + 8

        cListMembers.Top = 8 + borderHeight
        cListMembers.Width = cListNonmembers.Width
        cListMembers.Height = cListNonmembers.Height
        cListMembers.Left = Me.Width - 8 - cListMembers.Width - borderWidth


        Me.ResumeLayout()

    End Sub


#End Region

#Region "Auf Benutzereingaben reagieren"


    ''' <summary>
    ''' Every selection change re-evaluates both buttons, since each depends on a different list.
    ''' </summary>
    Private Sub cListNonMembers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListNonmembers.SelectedIndexChanged
        EnableButtons()
    End Sub

    ''' <summary>
    ''' MoveMember on the non-member list adds the selected entry, the same as the Add button; on
    ''' the member list it removes.
    ''' </summary>
    Private Sub cListNonMembers_MoveMember(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListNonmembers.MoveMember
        AddMember()
    End Sub

    Private Sub cListNonMembers_Browse(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListNonmembers.Browse
        If cListNonmembers.SelectedIndex < 0 Then
            Browse(Guid.Empty)
        Else
            Browse(nonMemberKeys.Item(cListNonmembers.SelectedIndex))
        End If

    End Sub

    Private Sub cListMembers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListMembers.SelectedIndexChanged
        EnableButtons()
    End Sub

    Private Sub cListMembers_MoveMember(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListMembers.MoveMember
        RemoveMember()
    End Sub

    Private Sub cListMembers_Browse(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListMembers.Browse
        If cListMembers.SelectedIndex < 0 Then
            Browse(Guid.Empty)
        Else
            Browse(memberKeys.Item(cListMembers.SelectedIndex))
        End If
    End Sub

    Private Sub cButtonAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cButtonAdd.Click
        AddMember()
    End Sub

    Private Sub cButtonRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cButtonRemove.Click
        RemoveMember()
    End Sub


    ''' <summary>
    ''' Maps the requested style to message box buttons and to the result that counts as agreement,
    ''' then reports whether the user chose it. The dialog is owned by the parent form and titled
    ''' with the table's friendly name.
    ''' </summary>
    Private Sub UIQueryConfirmationHandler(ByVal sender As Object, ByVal e As DataAccessor.UIQueryConfirmationEventArgs)
        Dim buttons As MessageBoxButtons
        Dim okResult As DialogResult
        Select Case e.Style
            Case IUserInterfaceConnector.ConfirmationStyle.OKCancel
                buttons = MessageBoxButtons.OKCancel
                okResult = DialogResult.OK
            Case IUserInterfaceConnector.ConfirmationStyle.YesNo
                buttons = MessageBoxButtons.YesNo
                okResult = DialogResult.Yes
        End Select
        e.UserAnsweredOK = MessageBox.Show(ParentForm, e.Message, DataForm.Table.FriendlyName, buttons, MessageBoxIcon.Question) = okResult
    End Sub
#End Region

End Class
