' Adds an allow-list to ItemReturningCollection: when ValidItemsCollection is set, every insert or
' replace must use an item already in that collection. NonNullItemsCollection also rejects
' Nothing. Validate is the single hook that InsertItem and SetItem consult before delegating to
' the base, which then applies the lock check and raises CollectionChanged.
Imports System.Xml.Serialization

Namespace Collections
  Public Class ItemCheckingCollection(Of TItem)
    Inherits ItemReturningCollection(Of TItem)

#Region " ValidItemsCollection "

    Private myValidItemsCollection As ItemReturningCollection(Of TItem)

    ''' <summary>
    ''' Gets or sets the ValidItemsCollection when adding unknown items.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <XmlIgnore()> _
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")> _
    Public Property ValidItemsCollection() As ItemReturningCollection(Of TItem)
      Get
        Return myValidItemsCollection
      End Get
      Set(ByVal Value As ItemReturningCollection(Of TItem))
        ' The new allow-list must already contain every current item, otherwise assignment throws
        ' and the old one stays; it is then locked for good, so it cannot change under this
        ' collection. Assigning Nothing removes the restriction.
        If Value IsNot Nothing Then
          For Each item As TItem In Me
            If Not Value.Contains(item) Then
              Throw New ItemNotInValidItemsCollectionException("This collection contains an item already which is not a member of the collection to which ValidItemsCollection should be set.")
            End If
          Next
          ' lock it if we pass it to us, but don't lock null
          Value.Lock()
        End If
        myValidItemsCollection = Value
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Returns True or throws, never False here; an override may return False, and then InsertItem
    ''' and SetItem skip the change silently.
    ''' </summary>
    Protected Overridable Function Validate(ByVal targetIndex As Integer, ByVal item As TItem) As Boolean
      If myValidItemsCollection Is Nothing OrElse myValidItemsCollection.Contains(item) Then
        Return True
      Else
        Throw New ItemNotInValidItemsCollectionException("This item is not in the list of valid items.")
      End If
    End Function

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TItem)
      If Validate(index, item) Then
        MyBase.InsertItem(index, item)
      End If
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TItem)
      If Validate(index, item) Then
        MyBase.SetItem(index, item)
      End If
    End Sub
  End Class

  Public Class NonNullItemsCollection(Of TItem)
    Inherits ItemCheckingCollection(Of TItem)

    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As TItem) As Boolean
      ' The allow-list is checked before the null test, so a Nothing absent from the allow-list
      ' raises ItemNotInValidItemsCollectionException rather than ArgumentNullException.
      If MyBase.Validate(targetIndex, item) Then
        If item Is Nothing Then
          Throw New ArgumentNullException("item")
        End If
        Return True
      Else
        Return False
      End If
    End Function
  End Class
End Namespace
