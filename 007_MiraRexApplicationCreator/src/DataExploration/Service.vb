' Owns the data-exploration tree for one application description, database factory and role
' checker, and lets subscribers supply record keys through the FindPrimaryKeys event. Construction
' validates these three objects, subscribes to every arbitrary restriction's ValueChanged event
' and builds a first root node. Each refresh, whether requested or caused by a restriction change,
' replaces the root with a new unpopulated tree and then raises Refreshed.
Namespace DataExploration

  Public Class Service
    Public Class FindPrimaryKeysEventArgs
      Inherits EventArgs

      Private myTable As Table
      Private myNewRowRequested As Boolean
      Private myKeys As New NonNullGuidCollection

      Public Sub New(ByVal table As Table)
        MyBase.new()

        If table Is Nothing Then Throw New ArgumentNullException("table")
        myTable = table
      End Sub

      Public ReadOnly Property Table() As Table
        Get
          Return myTable
        End Get
      End Property

      ''' <summary>
      ''' The getter returns True only while Keys is empty, and setting True clears Keys. For
      ''' example, if a handler requests a new row and then adds one key, NewRowRequested reads
      ''' False and KeysFound reads True.
      ''' </summary>
      Public Property NewRowRequested() As Boolean
        Get
          Return myNewRowRequested AndAlso Keys.Count = 0
        End Get
        Set(ByVal newValue As Boolean)
          myNewRowRequested = newValue

          If newValue Then Keys.Clear()
        End Set
      End Property

      Public ReadOnly Property Keys() As NonNullGuidCollection
        Get
          Return myKeys
        End Get
      End Property

      Public ReadOnly Property KeysFound() As Boolean
        Get
          Return Keys.Count > 0
        End Get
      End Property

    End Class

    Public Event FindPrimaryKeys As EventHandler(Of FindPrimaryKeysEventArgs)
    ''' <summary>
    ''' Declared Friend, so only code in this assembly can ask handlers for keys; with no
    ''' subscribers, the args stay empty.
    ''' </summary>
    Friend Sub OnFindPrimaryKeys(ByVal e As FindPrimaryKeysEventArgs)
      If e Is Nothing Then Throw New ArgumentNullException("e")
      RaiseEvent FindPrimaryKeys(Me, e)
    End Sub

    Public Event Refreshed As EventHandler
    Protected Sub OnRefreshed()
      RaiseEvent Refreshed(Me, EventArgs.Empty)
    End Sub

    Private myApplicationDescription As ApplicationDescription
    Private myDBFactory As IDBFactory
    Private myRoleMembershipChecker As RoleMembershipCheckerBase
    Private myRootNode As DataExplorationRootNode

    ''' <summary>
    ''' Shared by both constructors. RefreshInternal runs last so that RootNode is set before the
    ''' constructor returns, although Refreshed has no subscribers at that point.
    ''' </summary>
    Private Sub NewInternal(ByVal applicationDescription As ApplicationDescription, ByVal dbFactory As IDBFactory, ByVal roleMembershipChecker As RoleMembershipCheckerBase)
      If applicationDescription Is Nothing Then Throw New ArgumentNullException("applicationDescription")
      If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
      If roleMembershipChecker Is Nothing Then Throw New ArgumentNullException("roleMembershipChecker")

      myApplicationDescription = applicationDescription
      myDBFactory = dbFactory
      myRoleMembershipChecker = roleMembershipChecker

      'Register at all ArbitraryRestrictions
      For Each restriction As ArbitraryRestriction In myApplicationDescription.Database.ArbitraryRestrictions
        AddHandler restriction.ValueChanged, AddressOf ArbitraryRestrictionValueChangedHandler
      Next

      RefreshInternal()
    End Sub

    Private Sub RefreshInternal()
      ' Earlier nodes, including expanded ones, are dropped, and the new root lists nothing until
      ' PopulateChildren is called; Refreshed follows so that listeners can read the new RootNode.
      myRootNode = New DataExplorationRootNode(myApplicationDescription.Name, Me)
      OnRefreshed()
    End Sub

    Private Sub ArbitraryRestrictionValueChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
      RefreshInternal()
    End Sub

    Public Sub New()
      MyBase.New()

      ' Takes the DefaultObjects values; if any of them is Nothing, NewInternal throws
      ' ArgumentNullException.
      NewInternal(DefaultObjects.ApplicationDescription,
                  DefaultObjects.DBFactory,
                  DefaultObjects.RoleMembershipChecker)
    End Sub

    Public Sub New(ByVal applicationDescription As ApplicationDescription, ByVal dbFactory As IDBFactory, ByVal roleMembershipChecker As RoleMembershipCheckerBase)
      MyBase.New()

      NewInternal(applicationDescription, dbFactory, roleMembershipChecker)
    End Sub

    Public Sub Refresh()
      RefreshInternal()
    End Sub

    Public ReadOnly Property RootNode() As DataExplorationRootNode
      Get
        Return myRootNode
      End Get
    End Property

    Public ReadOnly Property ApplicationDescription() As ApplicationDescription
      Get
        Return myApplicationDescription
      End Get
    End Property

    Public ReadOnly Property DBFactory() As IDBFactory
      Get
        Return myDBFactory
      End Get
    End Property

    Public ReadOnly Property RoleMembershipChecker() As RoleMembershipCheckerBase
      Get
        Return myRoleMembershipChecker
      End Get
    End Property

  End Class

End Namespace
