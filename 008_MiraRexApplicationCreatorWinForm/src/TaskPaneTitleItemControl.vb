' Shows a task pane title item as a bold caption with a show/hide icon above a nested collection
' control that holds the item's children. CreateTaskPaneControls fills that collection from the
' title item's ChildItems and has it build their controls. Every expand and collapse goes through
' the SubitemsVisible setter, whether it comes from the icon, the caption or a parent calling
' HideOrShowAllSubitems. That setter keeps the collection's visibility and the icon in step.
Imports MiraRex.ApplicationCreator.TaskPane

Public Class TaskPaneTitleItemControl

    Private Sub SetShowHideIcon()
        If SubitemsVisible Then
            CPictureBox.Image = My.Resources.TaskPaneHide.ToBitmap
            CToolTip.SetToolTip(CPictureBox, "ausblenden")
        Else
            CPictureBox.Image = My.Resources.TaskPaneShow.ToBitmap
            CToolTip.SetToolTip(CPictureBox, "einblenden")
        End If
    End Sub

    Overrides Function CreateTaskPaneControls(ByVal factory As TaskPaneControlFactory) As Boolean
        If factory Is Nothing Then Throw New ArgumentNullException("factory")

        ' DirectCast throws if the item given to this control is not a TitleItem.
        Dim titleItem = DirectCast(TaskPaneItem, TitleItem)

        CTitle.Text = TaskPaneItem.FriendlyName

        ' The caption size is (7 + nesting count) points times the form scaling factor, so a
        ' nesting count of 2 at factor 1.0 gives 9 pt.
        CTitle.Font = New Font(CTitle.Font.FontFamily, (7 + titleItem.GetSubitemNestingCount) * MiraRex.WinForms.StandardForms.VisualStyleForm.FormScalingFactor, FontStyle.Bold, GraphicsUnit.Point)

        SetShowHideIcon()


        With CTaskPaneItemBaseCollectionControl
            .CColumnFlowLayoutPanel.AutoScroll = False
            .ApplicationCompleter = ApplicationCompleter
            .TaskPaneItems.Clear()
            .TaskPaneItems.AddRange(titleItem.ChildItems)
            ' The child collection's CreateControls result becomes this method's result.
            Return .CreateControls(factory)
        End With
    End Function

    ''' <summary>
    ''' May be overridden by a parent under certain circumstances
    ''' </summary>
    Public Overrides Sub HideOrShowAllSubitems(ByVal visible As Boolean)
        Me.SubitemsVisible = visible
    End Sub

    Private mySubitemsVisible As Boolean = True

    ''' <summary>
    ''' The requested visibility of the child collection is the only stored state, so the icon and the
    ''' persisted hidden list both follow it.
    ''' </summary>
    Overrides Property SubitemsVisible() As Boolean
        Get
            Return mySubitemsVisible
        End Get
        Set(ByVal Value As Boolean)
            mySubitemsVisible = Value
            CTaskPaneItemBaseCollectionControl.Visible = Value
            SetShowHideIcon()
        End Set
    End Property

    Private Sub CPictureBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CPictureBox.MouseDown
        SubitemsVisible = Not SubitemsVisible
    End Sub

    Private Sub CTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CTitle.MouseDown
        ' Clicking the caption only expands the item, while the icon toggles it.
        SubitemsVisible = True
    End Sub

End Class
