Imports MiraRex.Utilities.Collections
Imports MiraRex.Utilities.Mathematics.CorrelationCalculation
Imports MiraRex.Utilities.Trees
Imports Xunit

''' <summary>
''' Tests for the unique-item and parented collections and for trees, using the correlation
''' calculators and a small named item as members.
''' </summary>
Public Class CollectionsTests

  ''' <summary>An item with a parent and a unique name, as the collections' users implement them.</summary>
  Private Class NamedItem
    Implements IParented(Of Object), IUniqueProperty(Of String)

    Private myName As String
    Public Sub New(ByVal name As String)
      myName = name
    End Sub
    Public Property Name As String
      Get
        Return myName
      End Get
      Set(ByVal value As String)
        ' The changing event is raised before the name is stored, so a collection that throws from
        ' its handler vetoes the rename and the old name stays; the changed event afterwards lets
        ' it re-index the item.
        OnUniquePropertyChanging(New UniquePropertyChangingEventArgs(Of String)(value))
        myName = value
        OnUniquePropertyChanged(EventArgs.Empty)
      End Set
    End Property
    Public Property Parent As Object Implements IParented(Of Object).Parent
    Public Event ParentChanged As EventHandler Implements IParented(Of Object).ParentChanged
    Public Sub OnParentChanged(ByVal e As EventArgs) Implements IParented(Of Object).OnParentChanged
      RaiseEvent ParentChanged(Me, e)
    End Sub
    Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).UniquePropertyChanging
    Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of String).UniquePropertyChanged
    Public Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) Implements IUniqueProperty(Of String).OnUniquePropertyChanging
      RaiseEvent UniquePropertyChanging(Me, e)
    End Sub
    Public Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of String).OnUniquePropertyChanged
      RaiseEvent UniquePropertyChanged(Me, e)
    End Sub
    ''' <summary>
    ''' The value the collections use as the item's key.
    ''' </summary>
    Public ReadOnly Property UniquePropertyValue As String Implements IUniqueProperty(Of String).UniquePropertyValue
      Get
        Return myName
      End Get
    End Property
  End Class

  <Fact>
  Public Sub UniqueReferenceItemsRefuseRepeatsAndNothing()
    Dim item As New Object
    ' Without a mode the collection throws on a repeated reference and on Nothing.
    Dim strict As New UniqueReferenceItemsCollection(Of Object)
    strict.Add(item)
    Assert.Throws(Of NonUniqueItemException)(Sub() strict.Add(item))
    Assert.Throws(Of ArgumentNullException)(Sub() strict.Add(Nothing))
    ' IgnoreDuplicates skips the second Add silently, so the count stays 1.
    Dim lenient As New UniqueReferenceItemsCollection(Of Object)(UniqueItemsCheckMode.IgnoreDuplicates)
    lenient.Add(item)
    lenient.Add(item)
    Assert.Equal(1, lenient.Count)
  End Sub

  <Fact>
  Public Sub UniquePropertyItemsAreFoundByValueAndKeepItUnique()
    Dim items As New CorrelationCalculatorCollection(True)
    Dim linear As New LinearCorrelationCalculator()
    items.Add(linear)
    items.Add(New QuadraticCorrelationCalculator())
    ' The indexer finds an item by its unique property value.
    Assert.Same(linear, items(linear.UniquePropertyValue))
    ' A second calculator of the same kind has the same unique value and is refused.
    Assert.Throws(Of NonUniqueItemException)(Sub() items.Add(New LinearCorrelationCalculator()))
    ' Once valid values are set, only items whose unique value is in that list may be added; the
    ' cubic calculator's value is not.
    items.ValidUniquePropertiesCollection = New ItemReturningCollection(Of String) From {linear.UniquePropertyValue, New QuadraticCorrelationCalculator().UniquePropertyValue}
    items.Clear()
    Assert.Throws(Of ItemUniquePropertyNotInValidPropertiesException)(Sub() items.Add(New CubicCorrelationCalculator()))
  End Sub

  <Fact>
  Public Sub ParentedItemsTakeTheParentAndFollowRenames()
    Dim owner As New Object
    Dim items As New ParentedItemsCollection(Of Object, String, NamedItem)(True, owner)
    Dim a As New NamedItem("a")
    Dim b As New NamedItem("b")
    items.Add(a)
    items.Add(b)
    Assert.Same(owner, a.Parent)
    ' The rename to a name already in the collection is refused; b keeps its name.
    Assert.Throws(Of NonUniqueItemException)(Sub() b.Name = "a")
    b.Name = "c"
    ' After the rename the item is found under its new name, and the old name gives Nothing
    ' instead of throwing.
    Assert.Same(b, items("c"))
    Assert.Null(items("b"))
    Dim other As New ParentedItemsCollection(Of Object, String, NamedItem)(True, New Object)
    ' An item may belong to one parent only, so another collection refuses it.
    Assert.Throws(Of ItemHasParentAlreadyException)(Sub() other.Add(a))
    items.Remove(a)
    ' Removing an item clears its parent.
    Assert.Null(a.Parent)
  End Sub

  <Fact>
  Public Sub AFailedReplacementLeavesTheOldItemInPlace()
    Dim owner As New Object
    Dim items As New ParentedItemsCollection(Of Object, String, NamedItem)(True, owner)
    Dim a As New NamedItem("a")
    items.Add(a)
    items.Add(New NamedItem("b"))
    ' Replacing by index with an item whose name is taken fails, and the item that was to be
    ' replaced stays, still parented.
    Assert.Throws(Of NonUniqueItemException)(Sub() items(0) = New NamedItem("b"))
    Assert.Same(a, items("a"))
    Assert.Same(owner, a.Parent)
  End Sub

  <Fact>
  Public Sub TreeNodesKnowTheirParentAndAreFiltered()
    Dim tree As New Tree(Of Integer)
    Dim root As New Node(Of Integer)(1)
    Dim child As New Node(Of Integer)(2)
    tree.Nodes.Add(root)
    root.Nodes.Add(child)
    child.Nodes.Add(New Node(Of Integer)(3))
    Assert.Same(root, child.Parent)
    ' GetElements walks the whole tree, each parent before its children.
    Assert.Equal({1, 2, 3}, tree.GetElements().Select(Function(node) node.Payload))
    Assert.Equal({2}, tree.GetElements(Function(node) node.Payload Mod 2 = 0).Select(Function(node) node.Payload))
    ' Call is needed because a Visual Basic statement cannot start with New; child already has
    ' root as parent, so the add fails.
    Assert.Throws(Of ItemHasParentAlreadyException)(Sub() Call New Node(Of Integer)(4).Nodes.Add(child))
  End Sub

End Class
