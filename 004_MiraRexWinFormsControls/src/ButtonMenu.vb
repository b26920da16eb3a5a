''' <summary>
''' A button that drops its MenuItems down beneath itself when clicked.
''' </summary>
Public Class ButtonMenu
    Inherits Button

    Private WithEvents myMenu As New ContextMenuStrip

    ''' <summary>
    ''' Raised on every click before the menu opens, so handlers can fill or update MenuItems.
    ''' </summary>
    Public Event ButtonMenuDropDown As EventHandler
    Protected Sub OnButtonMenuDropDown()
        RaiseEvent ButtonMenuDropDown(Me, EventArgs.Empty)
    End Sub

    Public Event ButtonMenuItemClicked As EventHandler(Of ButtonMenuItemClickedEventArgs)
    Protected Sub OnButtonMenuItemClicked(ByVal item As ToolStripItem)
        RaiseEvent ButtonMenuItemClicked(Me, New ButtonMenuItemClickedEventArgs(item, MenuItems.IndexOf(item)))
    End Sub

    Public ReadOnly Property MenuItems() As ToolStripItemCollection
        Get
            Return myMenu.Items
        End Get
    End Property

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        OnButtonMenuDropDown()
        ' An empty menu is not shown.
        If MenuItems.Count > 0 Then
            myMenu.Show(Me, New Point(0, Height))
        End If
    End Sub

    Private Sub myMenu_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles myMenu.ItemClicked
        OnButtonMenuItemClicked(e.ClickedItem)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then myMenu.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

''' <summary>
''' Names the menu item of a <see cref="ButtonMenu" /> that was clicked, and its position in
''' MenuItems.
''' </summary>
Public Class ButtonMenuItemClickedEventArgs
    Inherits EventArgs

    Private myItem As ToolStripItem
    Private myIndex As Integer

    Public Sub New(ByVal item As ToolStripItem, ByVal index As Integer)
        myItem = item
        myIndex = index
    End Sub

    Public ReadOnly Property Item() As ToolStripItem
        Get
            Return myItem
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return myIndex
        End Get
    End Property

End Class
