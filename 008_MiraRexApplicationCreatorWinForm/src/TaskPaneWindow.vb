' Hosts an application's top-level task pane items in a form whose collapse state and auto-show
' option last between sessions. The constructor builds the item controls from the application
' description. Load then restores the auto-show checkbox and each item's SubitemsVisible from user
' configuration, and FormClosed writes both back. Items are identified by slash-separated paths of
' item names, built by walking the control tree, so restoring and storing must walk it the same
' way. The window stays open on a close-all-windows request, and two links collapse or expand
' every item.
Imports MiraRex.ApplicationCreator.TaskPane
Imports MiraRex.Configuration
Imports MiraRex.Utilities
Imports System.Collections.Specialized

Public Class TaskPaneWindow
    Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm
    Implements ICloseAllWindowsVeto

#Region "Persistence"
    Public Const AutoShowTaskPaneOnStartupPersistenceKey As String = "AutoShowTaskPaneOnStartup"

    Protected Overrides ReadOnly Property PersistedAppearanceKey() As String
        Get
            Return "TaskPanePersistedAppearance"
        End Get
    End Property

    Public Const TaskPaneHiddenItemsKey As String = "TaskPaneHiddenItems"

    ''' <summary>
    ''' Controls that are not task pane items are walked through with the path unchanged, so only
    ''' items add segments: item B inside item A gets the path /A/B. Any item whose path is not in
    ''' the list is made visible.
    ''' </summary>
    Private Sub SetHiddenItems(ByVal hiddenItems As StringCollection, ByVal ctrl As Control, ByVal itemPathSoFar As String)
        For Each control As Control In ctrl.Controls
            Dim cp = TryCast(control, TaskPaneItemControlBase)
            If cp Is Nothing Then
                SetHiddenItems(hiddenItems, control, itemPathSoFar)
            Else
                Dim itempath = itemPathSoFar + "/" + cp.TaskPaneItem.Name
                cp.SubitemsVisible = Not hiddenItems.Contains(itempath)
                SetHiddenItems(hiddenItems, control, itempath)
            End If
        Next
    End Sub

    Private Sub RestoreItemVisibility()
        ' With nothing stored, the default is an empty list, so every item starts expanded.
        Dim hiddenItems = DirectCast(ConfigurationManager.Item(TaskPaneHiddenItemsKey, OptionScope.User, New StringCollection), StringCollection)

        SetHiddenItems(hiddenItems, CTaskPaneItemBaseCollectionControl, String.Empty)
    End Sub

    Private Sub CollectHiddenItems(ByVal hiddenItems As StringCollection, ByVal ctrl As Control, ByVal itemPathSoFar As String)
        For Each control As Control In ctrl.Controls
            Dim cp = TryCast(control, TaskPaneItemControlBase)
            If cp Is Nothing Then
                CollectHiddenItems(hiddenItems, control, itemPathSoFar)
            Else
                Dim itempath = itemPathSoFar + "/" + cp.TaskPaneItem.Name
                ' Only collapsed items are recorded, and the list is rebuilt on each save, so
                ' paths of items that no longer exist drop out.
                If Not cp.SubitemsVisible Then hiddenItems.Add(itempath)
                CollectHiddenItems(hiddenItems, control, itempath)
            End If
        Next
    End Sub

    Private Sub StoreItemVisibility()
        Dim hiddenItems = New StringCollection
        CollectHiddenItems(hiddenItems, CTaskPaneItemBaseCollectionControl, String.Empty)
        Try
            ' A failed save is logged rather than thrown, so closing goes on.
            ConfigurationManager.Item(TaskPaneHiddenItemsKey, OptionScope.User) = hiddenItems
        Catch ex As Exception
            Logging.Log(ex)
        End Try
    End Sub
#End Region

    Public Sub New(ByVal applicationCompleter As ApplicationCompleter)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ScaleFormToScaleFactor()

        With CTaskPaneItemBaseCollectionControl
            .ApplicationCompleter = applicationCompleter
            .TaskPaneItems.Clear()
            .TaskPaneItems.AddRange(applicationCompleter.ApplicationDescription.TaskPaneItems)
            ' Layout is suspended while the controls are created and then performed once
            ' afterwards.
            SuspendLayout()
            .CreateControls(applicationCompleter.TaskPaneControlFactory)
            ResumeLayout(True)
        End With

   End Sub

    Private Sub TaskPaneWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Auto-show defaults to True when no value is stored.
        CAutoShowTaskPaneOnStartup.Checked = DirectCast(ConfigurationManager.Item(AutoShowTaskPaneOnStartupPersistenceKey, OptionScope.User, True), Boolean)
        RestoreItemVisibility()
   End Sub

    Private Sub TaskPaneWindow_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        StoreItemVisibility()
        Try
            ConfigurationManager.Item(AutoShowTaskPaneOnStartupPersistenceKey, OptionScope.User) = CAutoShowTaskPaneOnStartup.Checked
        Catch ex As Exception
            Logging.Log(ex)
        End Try
    End Sub

    Private Sub TaskPaneWindow_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Visible Then
            ' A saved position and size take priority. Without them, a window that is the only MDI
            ' child is tiled to fill the parent.
            If IsPersistedAppearanceAvailable Then
                RestoreAppearance(True)
            ElseIf MdiParent.MdiChildren.Length = 1 Then
                MdiParent.LayoutMdi(MdiLayout.TileHorizontal)
            End If
        End If
    End Sub

    ReadOnly Property ShouldCloseOnCloseAllWindows() As Boolean Implements ICloseAllWindowsVeto.ShouldCloseOnCloseAllWindows
        Get
            ' Returning False keeps this window open when all windows are closed.
            Return False
        End Get
    End Property

    Private Sub SetAllVisible(ByVal control As Control, ByVal visible As Boolean)
        For Each subcontrol As Control In control.Controls
            Dim p = TryCast(subcontrol, TaskPaneItemControlBase)
            If p IsNot Nothing Then
                p.HideOrShowAllSubitems(visible)
            End If
            ' Recursion also goes into item controls, so nested items are collapsed or expanded as
            ' well.
            SetAllVisible(subcontrol, visible)
        Next
    End Sub

    Private Sub CHideAll_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles CHideAll.LinkClicked
        SetAllVisible(CTaskPaneItemBaseCollectionControl, False)
    End Sub

    Private Sub CShowAll_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles CShowAll.LinkClicked
        SetAllVisible(CTaskPaneItemBaseCollectionControl, True)
    End Sub
End Class
