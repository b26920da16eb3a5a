Imports MiraRex.ApplicationCreator.TaskPane

''' <summary>
''' Base class for open table item controls.
''' </summary>
Partial Public Class TaskPaneOpenTableItemControl
    Inherits TaskPaneLinkItemControlBase

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub TaskPaneOpenTableItemControl_TaskPaneLinkItemClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TaskPaneLinkItemClicked
        ' Requires an OpenTableItem and a completer. Otherwise the cast or the call fails.
        Me.ApplicationCompleter.ShowDatabaseForm(CType(Me.TaskPaneItem, OpenTableItem).Table.MasterForm)
    End Sub

    Public Overrides Function CreateTaskPaneControls(ByVal factory As TaskPaneControlFactory) As Boolean
        If MyBase.CreateTaskPaneControls(factory) Then
            ' The table's own icon hint replaces any icon the base took from the item. Without
            ' either, a default is chosen, so a successful call always leaves an icon set.
            Dim iconHint = Hints.TableIconHint.Find(CType(Me.TaskPaneItem, OpenTableItem).Table.Hints)
            If iconHint IsNot Nothing Then
                Me.Icon = iconHint.IconAsBitmap
            ElseIf Me.Icon IsNot Nothing Then
                ' Keep the icon the base took from the item.
            ElseIf CType(Me.TaskPaneItem, OpenTableItem).Table.ManyRowsExpected Then
                Me.Icon = My.Resources.DefaultSearchTableTaskPaneIcon.ToBitmap()
            Else
                Me.Icon = My.Resources.DefaultOpenTableTaskPaneIcon.ToBitmap()
            End If
            Return True
        Else
            Return False
        End If
    End Function

End Class
