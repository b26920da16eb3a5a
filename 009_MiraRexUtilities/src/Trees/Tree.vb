' Builds a generic tree of nodes that each carry a payload and a child collection. Each Node's
' child collection is created with that node as its parent, while the Tree's top-level collection
' has none. GetElements searches the tree depth-first: Tree hands the filter to its
' NodeCollection, which calls Filter on each node. Each node tests itself first and then recurses
' into its own children, adding every match to one shared result collection.
Imports MiraRex.Utilities.Collections

Namespace Trees
Public Class Node(Of TPayload)
    Implements IParented(Of Node(Of TPayload))

    ''' <summary>
    ''' The owning node is passed to the child collection so that the collection knows which node it
    ''' belongs to.
    ''' </summary>
    Private myNodes As New NodeCollection(Of TPayload)(Me)
    Private myParent As Node(Of TPayload)

    Public ReadOnly Property Nodes() As NodeCollection(Of TPayload)
        Get
            Return myNodes
        End Get
    End Property

    Public Property Payload() As TPayload

    Protected Sub OnParentChanged(ByVal e As EventArgs)
        RaiseEvent ParentChanged(Me, e)
    End Sub

    ''' <summary>
    ''' The explicit interface member forwards to the protected OnParentChanged, so the event is
    ''' raised along a single path.
    ''' </summary>
    Private Sub IParented_OnParentChanged(ByVal e As System.EventArgs) Implements IParented(Of Node(Of TPayload)).OnParentChanged
        Me.OnParentChanged(e)
    End Sub

    Public Event ParentChanged As EventHandler Implements IParented(Of Node(Of TPayload)).ParentChanged

    Public Property Parent() As Node(Of TPayload) Implements IParented(Of Node(Of TPayload)).Parent
        Get
            Return myParent
        End Get
        Set(ByVal value As Node(Of TPayload))
            ' Parents are compared by reference, and assigning the current parent again is
            ' ignored. ParentChanged therefore fires only on a real change.
            If value Is myParent Then Return
            myParent = value
            OnParentChanged(EventArgs.Empty)
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal payload As TPayload)
        Me.Payload = payload
    End Sub

    ''' <summary>
    ''' The order is pre-order: for a matching node A with a matching child B, A is added before B
    ''' is visited.
    ''' </summary>
    Friend Sub Filter(ByVal condition As NodeFilter(Of TPayload), ByVal result As UniqueReferenceItemsCollection(Of Node(Of TPayload)))
        If condition.Invoke(Me) Then
            result.Add(Me)
        End If
        Nodes.Filter(condition, result)
    End Sub
End Class

Public Class NodeCollection(Of TPayload)
    Inherits ParentedUniqueReferenceItemsCollection(Of Node(Of TPayload), Node(Of TPayload))

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal parent As Node(Of TPayload))
        MyBase.New(parent)
    End Sub

    Friend Sub Filter(ByVal condition As NodeFilter(Of TPayload), ByVal result As UniqueReferenceItemsCollection(Of Node(Of TPayload)))
        For Each node As Node(Of TPayload) In Me
            node.Filter(condition, result)
        Next
    End Sub
End Class



Public Class Tree(Of TPayload)
    ''' <summary>
    ''' This collection is built without a parent, so it has no owning node.
    ''' </summary>
    Private myNodes As New NodeCollection(Of TPayload)

    Public ReadOnly Property Nodes() As NodeCollection(Of TPayload)
        Get
            Return myNodes
        End Get
    End Property

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")> _
    Public Function GetElements(ByVal condition As NodeFilter(Of TPayload)) As UniqueReferenceItemsCollection(Of Node(Of TPayload))
        ' Each call fills a new result collection, so results from earlier calls are unaffected.
        Dim result As New UniqueReferenceItemsCollection(Of Node(Of TPayload))
        Nodes.Filter(condition, result)
        Return result
    End Function

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")> _
    Public Function GetElements() As UniqueReferenceItemsCollection(Of Node(Of TPayload))
        ' A filter that always returns True collects every node at every depth.
        Return GetElements(Function(node) True)
    End Function
End Class
End Namespace
