' Edits a two-reference membership table as two lists. One list holds the rows of the other master
' table that no current detail row points to, and the other holds the rows that are pointed to.
' Moving an entry across inserts or deletes a detail row. FillListBoxes rebuilds both lists
' together with two key collections whose indexes match the list items, and every add, remove and
' browse path looks keys up by the selected index. Buttons and list events go through the same
' AddMember and RemoveMember routines, which recheck the selection and the user's permissions.
Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.ApplicationCreator.Rules
Imports MiraRex.Utilities.Errors
Imports MiraRex.Utilities
Imports MiraRex.Utilities.HighLevel

Partial Public Class MembershipTableEditor
    Inherits TableEditorBase
    Implements IReferenceControl
    Implements IDefaultFocus

    ''' <summary>
    ''' Holds one key per list item in the same order, so the item at index i has its key at index
    ''' i.
    ''' </summary>
    Private Class GuidCollection
        Inherits List(Of Guid)

    End Class

    Private _nonMemberKeys As GuidCollection = New GuidCollection
    Private _memberKeys As GuidCollection = New GuidCollection

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Uses the same selection and permission tests that AddMember and RemoveMember repeat, so
    ''' disabled buttons and refused list moves agree.
    ''' </summary>
    Private Sub EnableButtons()
        cButtonAdd.Enabled = _
          (cListNonmembers.SelectedIndex >= 0) _
          And CurrentUserPermissions.IsGranted(Operations.InsertIntoFirstTable)
        cButtonRemove.Enabled = _
          (cListMembers.SelectedIndex >= 0) _
          And CurrentUserPermissions.IsGranted(Rules.Operations.RemoveFromLists)
    End Sub

    ''' <summary>
    ''' Rebuilds both lists from scratch, and every change ends up here. Each master row whose key
    ''' is found in the detail field goes to the members list, and every other master row goes to
    ''' the nonmembers list. Key and caption are added together, so the key collections stay aligned
    ''' with the displayed text.
    ''' </summary>
    Public Sub FillListBoxes()
        _nonMemberKeys.Clear()
        Dim nonMembers As New System.Collections.Specialized.StringCollection
        _memberKeys.Clear()
        Dim members As New System.Collections.Specialized.StringCollection

        Dim fieldName As String = myDataSourceField.Name
        Dim masterTable As Table = myDataSourceField.MasterTable

        For Each referenceRow As DataRow In _
          ReferenceDataCache.GetReferenceData(masterTable).Rows
            Dim isNonmember As Boolean = True
            ' The first column of a reference row is taken as its Guid key.
            Dim referenceKey As Guid = CType(referenceRow(0), Guid)
            ' Scans the default view, so rows marked deleted by RemoveMember no longer count as
            ' members. The first match is enough.
            For Each detailRow As DataRowView In DataAccessor.Data.Tables(0).DefaultView
                If referenceKey.Equals(detailRow(fieldName)) Then
                    _memberKeys.Add(referenceKey)
                    members.Add(masterTable.RowDescriptionByReferenceView(referenceRow, Nothing))
                    isNonmember = False
                    Exit For
                End If
            Next
            If isNonmember Then
                _nonMemberKeys.Add(referenceKey)
                nonMembers.Add(masterTable.RowDescriptionByReferenceView(referenceRow, Nothing))
            End If
        Next

        ' Binding a fresh collection resets the selection, so the first item is selected again
        ' when there is one.
        cListNonmembers.DataSource = nonMembers
        If nonMembers.Count > 0 Then
            cListNonmembers.SelectedIndex = 0
        End If

        cListMembers.DataSource = members
        If members.Count > 0 Then
            cListMembers.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Inserts a detail row linking the parent record to the selected nonmember. The insert happens
    ''' only after all other data has passed the check and the user holds the insert permission.
    ''' </summary>
    Private Sub AddMember()
        If (cListNonmembers.SelectedIndex >= 0) And _
          CurrentUserPermissions.IsGranted(Operations.InsertIntoFirstTable) Then

            Dim cancelArguments As New ITableEditor.CheckAllDataEventArgs
            OnCheckAllData(cancelArguments)
            If cancelArguments.AllDataIsValid Then

                ' The index is kept so the nonmembers selection can stay at the same position
                ' after the lists are rebuilt.
                Dim index As Integer = cListNonmembers.SelectedIndex
                Dim key As Guid = _nonMemberKeys(index)

                ' The new row already carries the link to the parent record through
                ' DetailReferenceField, and the listed field is set to the chosen key right after.
                Dim row As DataRow = DataAccessor.AddNewRow( _
                  DataForm.View.ViewParts(0), _
                  DetailReferenceField, _
                  DetailReferenceValue)
                row(myDataSourceField.Name) = key

                ' An invalid row is kept only if the user confirms after seeing its row error.
                ' Otherwise the new row is removed again, so nothing is left behind.
                If DataAccessor.CheckRowDataIsValid( _
                   row, True, DataAccessor.DefaultTransaction) <> _
                   DataCheckResult.RowIsInvalid _
                   OrElse _
                   DataAccessor.QueryConfirmation( _
                      row.RowError & Environment.NewLine & _
                      Environment.NewLine & _
                      "Möchten Sie trotzdem fortfahren?", _
                      IUserInterfaceConnector.ConfirmationStyle.OKCancel) Then

                    FillListBoxes()

                    ' Keeps the same position if an item still sits there, or else steps one back.
                    ' For example, adding index 2 of 3 leaves 2 items, so index 1 is selected.
                    ' When the list has become empty, the value is -1.
                    If _nonMemberKeys.Count > index Then
                        cListNonmembers.SelectedIndex = index
                    Else
                        cListNonmembers.SelectedIndex = index - 1
                    End If
                    ' Selects the newly added key in the members list.
                    cListMembers.SelectedIndex = _memberKeys.IndexOf(key)
                    OnDataChanged(EventArgs.Empty)

                Else
                    DataAccessor.FirstTable.Rows.Remove(row)
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the detail row behind the selected member after listeners have had the chance to
    ''' forbid the delete through IsDeleteAllowed.
    ''' </summary>
    Private Sub RemoveMember()

        If (cListMembers.SelectedIndex >= 0) And _
          CurrentUserPermissions.IsGranted(Rules.Operations.RemoveFromLists) Then

            Dim cancelArguments As New ITableEditor.RowDeletingEventArgs
            OnRowDeleting(cancelArguments)
            If cancelArguments.IsDeleteAllowed Then

                Dim key As Guid = _memberKeys(cListMembers.SelectedIndex)
                Dim referenceField As String = myDataSourceField.Name
                Dim index As Integer = cListMembers.SelectedIndex

                ' Only the first row holding the key is deleted. Delete marks it as deleted, which
                ' takes it out of the default view that FillListBoxes reads.
                For Each referenceRow As DataRowView In DataAccessor.Data.Tables(0).DefaultView
                    If key.Equals(referenceRow.Row(referenceField)) Then
                        referenceRow.Row.Delete()
                        Exit For
                    End If
                Next

                FillListBoxes()
                ' The removed key is now a nonmember, so it is selected there. The members
                ' selection follows the same keep-or-step-back rule as in AddMember.
                cListNonmembers.SelectedIndex = _nonMemberKeys.IndexOf(key)
                If _memberKeys.Count > index Then
                    cListMembers.SelectedIndex = index
                Else
                    cListMembers.SelectedIndex = index - 1
                End If
                OnDataChanged(EventArgs.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the master table's form at the given key. The browse handlers pass Guid.Empty when
    ''' nothing is selected.
    ''' </summary>
    Private Sub Browse(ByVal key As Guid)
        ApplicationCompleter.ShowDatabaseForm(myDataSourceField.MasterTable.MasterForm, key)
    End Sub

    ''' <summary>
    ''' Lays out the two lists with 8-pixel margins inside any 3D border, puts them side by side
    ''' with equal widths, and places the buttons in the gap between them. For example, with Width
    ''' 448, no border, a button width of 32 and RightListMargin 0, each list is (448-16-32)\2 = 200
    ''' wide. The add button then starts at 208 and the members list at 448-8-200 = 240.
    ''' </summary>
    Private Sub MembershipEditor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        SuspendLayout()
        Dim MarginLeft As Integer
        Dim MarginTop As Integer
        If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
            MarginLeft = SystemInformation.Border3DSize.Width
            MarginTop = SystemInformation.Border3DSize.Height
        Else
            MarginLeft = 0
            MarginTop = 0
        End If
        cListNonmembers.Left = 8 + MarginLeft
        cListNonmembers.Top = 8 + MarginTop
        cListNonmembers.Width = (Width - 2 * MarginLeft - 16 - cButtonAdd.Width _
            - cListNonmembers.RightListMargin) \ 2
        cListNonmembers.Height = Height - 2 * MarginTop - 16

        cButtonAdd.Left = cListNonmembers.Left + cListNonmembers.Width
        ' Centres the button pair, two button heights plus an 8-pixel gap, in the list height
        ' below TopAlignment. For example, with Top 8, TopAlignment 16, Height 184 and button
        ' height 24, this gives 8+16+(184-16-48-8)\2 = 80.
        cButtonAdd.Top = cListNonmembers.Top + cListNonmembers.TopAlignment + _
              (cListNonmembers.Height - cListNonmembers.TopAlignment - _
                    2 * cButtonAdd.Height - 8) \ 2
        cButtonRemove.Left = cButtonAdd.Left
        cButtonRemove.Top = cButtonAdd.Top + cButtonAdd.Height + 8

        cListMembers.Top = 8 + MarginTop
        cListMembers.Width = cListNonmembers.Width
        cListMembers.Height = cListNonmembers.Height
        cListMembers.Left = Width - 8 - cListMembers.Width - MarginLeft

        ResumeLayout()
    End Sub

    Private Sub cListNonMembers_SelectedIndexChanged(ByVal sender As Object, _
      ByVal e As System.EventArgs) Handles cListNonmembers.SelectedIndexChanged

        EnableButtons()
    End Sub

    Private Sub cListNonMembers_MoveMember(ByVal sender As Object, _
      ByVal e As System.EventArgs) Handles cListNonmembers.MoveMember

        AddMember()
    End Sub

    Private Sub cListNonMembers_Browse(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListNonmembers.Browse
        If cListNonmembers.SelectedIndex < 0 Then
            Browse(Guid.Empty)
        Else
            Browse(_nonMemberKeys(cListNonmembers.SelectedIndex))
        End If
    End Sub

    Private Sub cListMembers_SelectedIndexChanged(ByVal sender As Object, _
      ByVal e As System.EventArgs) Handles cListMembers.SelectedIndexChanged

        EnableButtons()
    End Sub

    Private Sub cListMembers_MoveMember(ByVal sender As Object, _
      ByVal e As System.EventArgs) Handles cListMembers.MoveMember

        RemoveMember()
    End Sub

    Private Sub cListMembers_Browse(ByVal sender As Object, ByVal e As System.EventArgs) Handles cListMembers.Browse
        If cListMembers.SelectedIndex < 0 Then
            Browse(Guid.Empty)
        Else
            Browse(_memberKeys(cListMembers.SelectedIndex))
        End If
    End Sub

    Private Sub cButtonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cButtonAdd.Click
        AddMember()
    End Sub

    Private Sub cButtonRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cButtonRemove.Click
        RemoveMember()
    End Sub

    ''' <summary>
    ''' Shows the confirmation as a message box titled with the table's friendly name.
    ''' UserAnsweredOK is true only when the answer is the affirmative button of the requested
    ''' style.
    ''' </summary>
    Private Sub UIQueryConfirmationHandler(ByVal sender As Object, ByVal e As DataAccessor.UIQueryConfirmationEventArgs)
        Dim confirmationStyle As MessageBoxButtons
        Dim okAnswer As DialogResult
        Select Case e.Style
            Case IUserInterfaceConnector.ConfirmationStyle.OKCancel
                confirmationStyle = MessageBoxButtons.OKCancel
                okAnswer = DialogResult.OK
            Case IUserInterfaceConnector.ConfirmationStyle.YesNo
                confirmationStyle = MessageBoxButtons.YesNo
                okAnswer = DialogResult.Yes
        End Select
        e.UserAnsweredOK = _
          MessageBox.Show(ParentForm, e.Message, _
            DataForm.Table.FriendlyName, confirmationStyle, _
              MessageBoxIcon.Question) = okAnswer
    End Sub

    ''' <summary>
    ''' Accepts only a MembershipTable whose non-system fields are exactly two reference fields. For
    ''' example, two reference fields plus system fields give True, a third reference field returns
    ''' False on reaching it, and any non-reference field gives False.
    ''' </summary>
    Public Shared Function IsUsable(ByVal table As Table) As Boolean
        If TypeOf table Is MembershipTable Then
            Dim referenceFieldCounter As Integer
            For Each field As Field In table.Fields
                If Not field.IsSystemField Then
                    If TypeOf field Is ReferenceField Then
                        If referenceFieldCounter < 2 Then
                            referenceFieldCounter += 1
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            Next
            Return referenceFieldCounter = 2
        Else
            Return False
        End If
    End Function

    <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", _
      "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="parentIs")> _
    Public Sub New( _
      ByVal applicationCompleter As ApplicationCompleter, _
      ByVal dataForm As DetailForm, _
      ByVal shortcutGenerator As ShortcutGenerator, _
      ByVal parentIsTabPage As Boolean)

        MyBase.New(applicationCompleter, dataForm)
        InitializeComponent()

        If Not IsUsable(dataForm.Table) Then
            Throw New ArgumentException( _
              "MembershipEditor kann nur für standardmäßige MembershipTables genutzt werden.")
        End If

        ' The form reaches this table through one reference field, so the lists show the master
        ' table of the other one.
        With CType(dataForm.Table, MembershipTable)
            If dataForm.ReferenceField Is .ReferenceField1 Then
                myDataSourceField = .ReferenceField2
            Else
                myDataSourceField = .ReferenceField1
            End If
        End With

        ' Inside a tab page the panel has no border. The resize and preferred-size code add the 3D
        ' border size only when it is present.
        If parentIsTabPage Then
            cMainPanel.BorderStyle = BorderStyle.None
        Else
            cMainPanel.BorderStyle = BorderStyle.Fixed3D
        End If
        cListNonmembers.Text = _
          myDataSourceField.MasterTable.FriendlyName & ":"
        cListMembers.Text = dataForm.FriendlyName & ":"
        ' Controls are passed to the shortcut generator in their visual order, from left list
        ' through the buttons to the right list.
        shortcutGenerator.Add(cListNonmembers)
        shortcutGenerator.Add(cButtonAdd)
        shortcutGenerator.Add(cButtonRemove)
        shortcutGenerator.Add(cListMembers)

        ' Registers for data change notifications, scales the control for the user, and subscribes
        ' to the accessor's confirmation requests so they are shown by UIQueryConfirmationHandler.
        applicationCompleter.DataChangeNotifier.RegisterForChanges(Me)
        VisualStyleForm.ScaleControlToScaleFactor(Me)

        AddHandler DataAccessor.UIQueryConfirmation, AddressOf UIQueryConfirmationHandler
    End Sub

    ''' <summary>
    ''' Returns a base height of 200, plus the 3D border when present, scaled for the user. When
    ''' realize is set, the result is also applied to the control's Height.
    ''' </summary>
    Default Public Overrides ReadOnly Property PreferredHeight(ByVal realize As Boolean) As Integer
        Get
            Dim result As Integer
            If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
                result = 200 + SystemInformation.Border3DSize.Height
            Else
                result = 200
            End If
            result = VisualStyleForm.ScaleForUser(result)
            If realize Then
                Height = result
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Works like PreferredHeight with a base of 448, and when realize is set the result is applied
    ''' to Width.
    ''' </summary>
    Public Overrides ReadOnly Property PreferredWidth(ByVal realize As Boolean) As Integer
        Get
            Dim result As Integer
            If cMainPanel.BorderStyle = BorderStyle.Fixed3D Then
                result = 448 + SystemInformation.Border3DSize.Height
            Else
                result = 448
            End If
            result = VisualStyleForm.ScaleForUser(result)
            If realize Then
                Width = result
            End If
            Return result
        End Get
    End Property

    ''' <summary>
    ''' The lists depend on the loaded detail rows, so they are rebuilt after the base class has
    ''' loaded the data.
    ''' </summary>
    Public Overrides Sub LoadDetailData(ByVal foreignKey As Guid)
        MyBase.LoadDetailData(foreignKey)
        FillListBoxes()
    End Sub

    Public ReadOnly Property MasterTable() As Table Implements IReferenceControl.MasterTable
        Get
            Return myDataSourceField.MasterTable
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the lists so that changed master rows and captions show up in both of them.
    ''' </summary>
    Public Overrides Sub ReloadReferenceData() Implements IReferenceControl.ReloadReferenceData
        FillListBoxes()
    End Sub

    Public Sub DefaultFocus() Implements IDefaultFocus.DefaultFocus
        cListMembers.Focus()
    End Sub

End Class
