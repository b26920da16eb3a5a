Namespace DataExploration

  ''' <summary>
  ''' This node represents an element of the hierarchy of data (like database
  ''' records) that the system is exploring. The hierarchy is built lazily
  ''' to simplify the search for a specific record.
  ''' </summary>
  Public MustInherit Class NodeBase
    ''' <summary>
    ''' Parent and Service are set only through SetInfo, usually when the node is added to a
    ''' parent's Nodes. Until then both are Nothing.
    ''' </summary>
    Private myText As String
    Private myParent As NodeBase
    Private myService As Service
    Private myNodes As New DataExplorationNodeCollection

    Protected Sub New(ByVal text As String)
      MyBase.new()

      myText = text
    End Sub

    ''' <summary>
    ''' Adds child nodes to Nodes. TopLevelTableNode returns True when its rows came from
    ''' FindPrimaryKeys; the other nodes here return False.
    ''' </summary>
    Public MustOverride Function PopulateChildren() As Boolean

    ''' <summary>
    ''' Parent may be Nothing for the root, but service may not. Rebinding the child collection
    ''' makes nodes added later take this node as their parent.
    ''' </summary>
    Friend Overridable Sub SetInfo(ByVal parent As NodeBase, ByVal service As Service)
      If service Is Nothing Then Throw New ArgumentNullException("Service")

      myParent = parent
      myService = service
      myNodes.SetInfo(Me, service)
    End Sub

    Public Property Text() As String
      Get
        ' Never returns Nothing.
        If myText Is Nothing Then
          Return String.Empty
        Else
          Return myText
        End If
      End Get
      Set(ByVal value As String)
        myText = value
      End Set
    End Property

    Public ReadOnly Property Parent() As NodeBase
      Get
        Return myParent
      End Get
    End Property

    Public ReadOnly Property Service() As Service
      Get
        Return myService
      End Get
    End Property

    Public ReadOnly Property Nodes() As DataExplorationNodeCollection
      Get
        Return myNodes
      End Get
    End Property

    ''' <summary>
    ''' Returns True if this node cannot have any child nodes. In this case,
    ''' expanding the node is useless.
    ''' </summary>
    Public Overridable ReadOnly Property CouldHaveChildren() As Boolean
      Get
        Return True
      End Get
    End Property

    ''' <summary>
    ''' Returns True if generation of the child nodes is known to be time-consuming.
    ''' The UI then should show a "FromProgress" window before populating the children.
    ''' This flag is only evaluated if <see cref="CouldHaveChildren"/> is True.
    ''' </summary>
    Public Overridable ReadOnly Property IsPopulateChildrenExpensive() As Boolean
      Get
        Return False
      End Get
    End Property

  End Class

End Namespace
