Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.DataExploration
Imports MiraRex.Configuration

''' <summary>
''' The data explorer docked in the main form: a tree over the nodes of a
''' <see cref="DataExploration.Service"/>, filled lazily as nodes are expanded. Opening a row node
''' (double-click or Enter) raises <see cref="ShowRow"/>.
''' </summary>
Public Class DataExplorer
  Inherits UserControl

  ''' <summary>
  ''' Carries the master form and the primary key of the row to show.
  ''' </summary>
  Public Class ShowRowEventArgs
    Inherits EventArgs

    Public Sub New(ByVal form As MasterForm, ByVal primaryKey As Guid)
      Me.Form = form
      Me.PrimaryKey = primaryKey
    End Sub

    Public ReadOnly Property Form As MasterForm
    Public ReadOnly Property PrimaryKey As Guid
  End Class

  Public Event ShowRow As EventHandler(Of ShowRowEventArgs)

  ''' <summary>Stands for the children of a node that has not been expanded yet.</summary>
  Private Const PlaceholderKey As String = "Placeholder"

  Private WithEvents myTree As New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
  Private WithEvents myService As Service
  Private myApplicationIcon As Icon

  Public Sub New()
    myTree.ImageList = New ImageList With {.ColorDepth = ColorDepth.Depth32Bit}
    Controls.Add(myTree)
  End Sub

  ''' <summary>The icon of the root node.</summary>
  Public Property ApplicationIcon As Icon
    Get
      Return myApplicationIcon
    End Get
    Set(ByVal value As Icon)
      myApplicationIcon = value
      myTree.ImageList.Images.Clear()
      myTree.ImageList.Images.Add(If(value, My.Resources.DataExplorerTable))
      myTree.ImageList.Images.Add(My.Resources.DataExplorerTable)
    End Set
  End Property

  ''' <summary>Whether a form opened from the explorer is shown maximized.</summary>
  Public Property AutoMaximize As Boolean

  Public Property Service As Service
    Get
      Return myService
    End Get
    Set(ByVal value As Service)
      myService = value
      FillTree()
    End Set
  End Property

  ''' <summary>Builds the tree again from fresh data of the service.</summary>
  Public Sub RefreshData()
    If myService IsNot Nothing Then myService.Refresh()
  End Sub

  Private Sub myService_Refreshed(ByVal sender As Object, ByVal e As EventArgs) Handles myService.Refreshed
    FillTree()
  End Sub

  Private Sub FillTree()
    myTree.BeginUpdate()
    Try
      myTree.Nodes.Clear()
      If myService IsNot Nothing Then
        Dim root As TreeNode = CreateTreeNode(myService.RootNode)
        root.ImageIndex = 0
        root.SelectedImageIndex = 0
        myTree.Nodes.Add(root)
        root.Expand()
      End If
    Finally
      myTree.EndUpdate()
    End Try
  End Sub

  Private Shared Function CreateTreeNode(ByVal node As NodeBase) As TreeNode
    Dim treeNode As New TreeNode(node.Text, 1, 1) With {.Tag = node}
    If node.CouldHaveChildren Then treeNode.Nodes.Add(PlaceholderKey, String.Empty)
    Return treeNode
  End Function

  Private Sub myTree_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles myTree.BeforeExpand
    If Not e.Node.Nodes.ContainsKey(PlaceholderKey) Then Return
    Dim node As NodeBase = DirectCast(e.Node.Tag, NodeBase)
    If node.IsPopulateChildrenExpensive Then Cursor = Cursors.WaitCursor
    Try
      node.PopulateChildren()
      e.Node.Nodes.Clear()
      For Each child As NodeBase In node.Nodes
        e.Node.Nodes.Add(CreateTreeNode(child))
      Next
    Finally
      Cursor = Cursors.Default
    End Try
  End Sub

  Private Sub OpenSelectedRow()
    Dim row As RowNode = TryCast(myTree.SelectedNode?.Tag, RowNode)
    If row IsNot Nothing Then RaiseEvent ShowRow(Me, New ShowRowEventArgs(row.Form, row.PrimaryKey))
  End Sub

  Private Sub myTree_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles myTree.NodeMouseDoubleClick
    myTree.SelectedNode = e.Node
    OpenSelectedRow()
  End Sub

  Private Sub myTree_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles myTree.KeyDown
    If e.KeyCode = Keys.Enter Then OpenSelectedRow()
  End Sub

  Private ReadOnly Property AppearanceKey As String
    Get
      Return Application.ProductName & "DataExplorerAppearance"
    End Get
  End Property

  ''' <summary>Stores the width and <see cref="AutoMaximize"/> in the user's settings.</summary>
  Public Sub PersistAppearance()
    ConfigurationManager.Item(AppearanceKey & "Width", OptionScope.User) = Width
    ConfigurationManager.Item(AppearanceKey & "AutoMaximize", OptionScope.User) = AutoMaximize
  End Sub

  ''' <summary>Restores what <see cref="PersistAppearance"/> stored, if anything.</summary>
  Public Sub RestoreAppearance()
    Width = CInt(ConfigurationManager.Item(AppearanceKey & "Width", OptionScope.User, Width))
    AutoMaximize = CBool(ConfigurationManager.Item(AppearanceKey & "AutoMaximize", OptionScope.User, AutoMaximize))
  End Sub

End Class
