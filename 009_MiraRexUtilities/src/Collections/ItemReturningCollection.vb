' Extends the framework Collection with a one-way lock, a CollectionChanged event, type-filtered
' lookups, reordering and sorting. Every change, including those made by MoveBefore, MoveTo and
' Sort, passes through the overridden ClearItems, InsertItem, RemoveItem or SetItem. After Lock
' each of them throws, and otherwise each raises CollectionChanged once. Subclasses can veto moves
' through CheckMoveIndexes.
Imports System.Collections.ObjectModel

Namespace Collections
  Public Class ItemReturningCollection(Of TItem)
    Inherits Collection(Of TItem)

    Public Event CollectionChanged As EventHandler

    Protected Sub OnCollectionChanged(ByVal e As EventArgs)
      If e Is Nothing Then
        Throw New ArgumentNullException("e")
      End If

      RaiseEvent CollectionChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Runs before the base change in every mutating override, so a locked collection throws before
    ''' any item changes and no event is raised.
    ''' </summary>
    Private Sub CheckLock()
      If Me.myIsLocked Then
        Throw New InvalidOperationException("This collection has been locked and cannot be altered.")
      End If
    End Sub

    Protected Overrides Sub ClearItems()
      CheckLock()
      MyBase.ClearItems()
      OnCollectionChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TItem)
      CheckLock()
      MyBase.InsertItem(index, item)
      OnCollectionChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub RemoveItem(ByVal index As Integer)
      CheckLock()
      MyBase.RemoveItem(index)
      OnCollectionChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TItem)
      CheckLock()
      MyBase.SetItem(index, item)
      OnCollectionChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Returns the item passed in, so a new item can be added and used in one expression.
    ''' </summary>
    Public Function Add(ByVal item As TItem) As TItem
      MyBase.Add(item)
      Return item
    End Function

    ''' <summary>
    ''' Returns Nothing, the default of T, when the item at index is not a T; an index out of range
    ''' still throws.
    ''' </summary>
    Public Function GetItem(Of T As TItem)(ByVal index As Integer) As T
      Dim item As TItem = MyBase.Item(index)
      If TypeOf item Is T Then
        Return CType(item, T)
      Else
        Return Nothing
      End If
    End Function

    Public Function FindFirst(Of T As TItem)() As T
      For Each item As TItem In Me
        If TypeOf item Is T Then
          Return CType(item, T)
        End If
      Next

      Return Nothing
    End Function

    Public Function FindLast(Of T As TItem)() As T
      For i As Integer = Me.Count - 1 To 0 Step -1
        Dim item As TItem = MyBase.Item(i)
        If TypeOf item Is T Then
          Return CType(item, T)
        End If
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Builds a new, unlocked collection of the matching items in their original order; it is empty
    ''' when nothing matches.
    ''' </summary>
    Public Function FindAll(Of T As TItem)() As ItemReturningCollection(Of T)
      Dim result As New ItemReturningCollection(Of T)()
      For Each item As TItem In Me
        If TypeOf item Is T Then
          result.Add(CType(item, T))
        End If
      Next

      Return result
    End Function

    ' we don't provide a generic type parameter, therefore we do not need the suggested usage of this method
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")> _
    Public Function IndexOfFirst(Of T As TItem)() As Integer
      For i As Integer = 0 To Me.Count - 1
        Dim item As TItem = MyBase.Item(i)
        If TypeOf item Is T Then
          Return i
        End If
      Next

      Return -1
    End Function

    ' we don't provide a generic type parameter, therefore we do not need the suggested usage of this method
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")> _
    Public Function IndexOfLast(Of T As TItem)() As Integer
      For i As Integer = Me.Count - 1 To 0 Step -1
        Dim item As TItem = MyBase.Item(i)
        If TypeOf item Is T Then
          Return i
        End If
      Next

      Return -1
    End Function

    Private myIsLocked As Boolean

    Public ReadOnly Property IsLocked() As Boolean
      Get
        Return myIsLocked
      End Get
    End Property

    ''' <summary>
    ''' There is no unlock; afterwards every Clear, Add, Insert, Remove, item assignment, move or
    ''' sort throws InvalidOperationException.
    ''' </summary>
    Public Sub Lock()
      Me.myIsLocked = True
    End Sub

    ''' <summary>
    ''' Empty by default; an override can throw to forbid a move before anything has changed.
    ''' </summary>
    Protected Overridable Sub CheckMoveIndexes(ByVal fromIndex As Integer, ByVal toIndex As Integer)
    End Sub

    Public Sub MoveBefore(ByVal fromIndex As Integer, ByVal beforeIndex As Integer)
      If fromIndex < 0 Or fromIndex >= Me.Count Then
        Throw New ArgumentOutOfRangeException("fromIndex")
      End If

      If beforeIndex < 0 Or beforeIndex > Me.Count Then
        Throw New ArgumentOutOfRangeException("toIndex")
      End If

      If fromIndex = beforeIndex Then
        Exit Sub
      End If

      CheckMoveIndexes(fromIndex, beforeIndex)


      Dim item As TItem = MyBase.Item(fromIndex)
      MyBase.RemoveAt(fromIndex)

      ' Removing the item shifts later items down by one, so a target after the source is
      ' decremented. E.g. with five items, fromIndex 1 and beforeIndex 4, beforeIndex becomes 3
      ' and the item lands just before the item that was at index 4.
      If fromIndex < beforeIndex Then
        beforeIndex -= 1
      End If

      ' A beforeIndex equal to the old Count means the end: from 1 before 5 in five items gives 4
      ' after the decrement, equal to the new Count, so the item is appended.
      If beforeIndex < Me.Count Then
        MyBase.Insert(beforeIndex, item)
      Else
        MyBase.Add(item)
      End If
    End Sub

    ''' <summary>
    ''' toIndex is the item's final position. E.g. in five items, from 1 to 3 inserts at 3 after
    ''' removal; from 0 to 4 leaves toIndex equal to the new Count of 4, so the item is appended and
    ''' ends at index 4.
    ''' </summary>
    Public Sub MoveTo(ByVal fromIndex As Integer, ByVal toIndex As Integer)
      If fromIndex < 0 OrElse fromIndex >= Me.Count Then
        Throw New ArgumentOutOfRangeException("fromIndex")
      End If

      If toIndex < 0 OrElse toIndex >= Me.Count Then
        Throw New ArgumentOutOfRangeException("toIndex")
      End If

      If fromIndex = toIndex Then
        Exit Sub
      End If

      CheckMoveIndexes(fromIndex, toIndex)


      Dim item As TItem = MyBase.Item(fromIndex)
      MyBase.RemoveAt(fromIndex)

      If toIndex < Me.Count Then
        MyBase.Insert(toIndex, item)
      Else
        MyBase.Add(item)
      End If
    End Sub

    Public Function ToArray() As TItem()
      ' With Count 0 the upper bound is -1, which creates an empty array.
      Dim result(Me.Count - 1) As TItem
      For i As Integer = 0 To Me.Count - 1
        result(i) = MyBase.Item(i)
      Next

      Return result
    End Function

    Public Sub AddRange(ByVal collection As IEnumerable(Of TItem))
      If collection Is Nothing Then
        Throw New ArgumentNullException("source")
      End If

      For Each item As TItem In collection
        MyBase.Add(item)
      Next
    End Sub

    Public Sub Sort(ByVal comparer As IComparer(Of TItem))
      If comparer Is Nothing Then
        Throw New ArgumentNullException("comparer")
      End If

      ' Sorts a copy, then Clear and AddRange rebuild the collection, raising CollectionChanged
      ' once for the clear and once per item; Array.Sort is not stable, so equal items may swap
      ' places.
      Dim values As TItem() = ToArray()
      Array.Sort(values, comparer)
      Clear()
      AddRange(values)
    End Sub

    Public Sub Sort(ByVal comparison As Comparison(Of TItem))
      If comparison Is Nothing Then
        Throw New ArgumentNullException("comparison")
      End If

      Dim values As TItem() = ToArray()
      Array.Sort(values, comparison)
      Clear()
      AddRange(values)
    End Sub

    ''' <summary>
    ''' Uses the default comparer, so items must be comparable or Array.Sort throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Sub Sort()
      Dim result As TItem() = ToArray()
      Array.Sort(result)
      Clear()
      AddRange(result)
    End Sub

    ''' <summary>
    ''' The Class constraint permits TryCast, which yields Nothing instead of throwing when the item
    ''' is not a T.
    ''' </summary>
    Public Function ItemTyped(Of T As {Class, TItem})(ByVal index As Integer) As T
      Return TryCast(MyBase.Item(index), T)
    End Function
  End Class
End Namespace
