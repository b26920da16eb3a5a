Imports System.Collections.Generic
Imports System.Text

''' <summary>The ObjectSet class is a hash set based implementation of a set of objects.</summary>
''' <remarks><p class="Remarks">A set is a data structure which stores only one instance of an object.
''' Adding an already added object or removing a not added object should not cause any error.</p>
''' <p class="Remarks">You can use the ObjectSet class to store arbitrary objects. The set orders its entries randomly.</p>
''' <p class="Remarks">It is not intended to access elements of the set directly. Instead they are added
''' to the set dynamically, or a whole set is modified by including or excluding other sets.</p></remarks>
Public Class ObjectSet(Of T)
    ''' <summary>
    ''' HashSet uses T's default equality, so two items count as the same when Equals and
    ''' GetHashCode agree, not only when they are the same reference.
    ''' </summary>
    Private myItems As New HashSet(Of T)
    Private myNullAllowed As Boolean
    Private myIsFrozen As Boolean

#Region " NullAllowed "
    ''' <summary>
    ''' Every mutating member calls this first. Once frozen, a set stays frozen because nothing
    ''' resets the flag.
    ''' </summary>
    Private Sub CheckFrozen()
        If myIsFrozen Then Throw New InvalidOperationException("You cannot modify a frozen ObjectSet.")
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(ByVal nullAllowed As Boolean)
        myNullAllowed = nullAllowed
    End Sub

    Public Property NullAllowed() As Boolean
        Get
            Return myNullAllowed
        End Get
        Set(ByVal value As Boolean)
            ' Switching nulls off is refused only while a null is stored. Switching them on is
            ' always allowed.
            If myNullAllowed AndAlso value = False AndAlso Contains(Nothing) Then Throw New InvalidOperationException("NullAllowed cannot be set to False if the set already contains a Null value.")
            myNullAllowed = value
        End Set
    End Property
#End Region

#Region " Include / Exclude"
    ''' <summary>Adds an item to the set.</summary>
    ''' <param name="item">The item to add.</param>
    ''' <returns>True if item was added, False if it was already added.</returns>
    Public Function Include(ByVal item As T) As Boolean
        CheckFrozen()

        ' For a value type T, Is Nothing is never True, so this check only affects reference and
        ' nullable types.
        If item Is Nothing AndAlso myNullAllowed = False Then Throw New ArgumentNullException("item")
        ' HashSet.Add returns False for a duplicate instead of throwing, which gives the "already
        ' added" result.
        Return myItems.Add(item)
    End Function

    ''' <summary>Adds a group of items to the set.</summary>
    ''' <param name="items">The group of items to add.</param>
    ''' <returns>True if at least one item was added, False if no item was added.</returns>
    Public Function Include(ByVal items() As T) As Boolean
        CheckFrozen()

        Dim Result As Boolean
        ' Items are added one by one. If a null is rejected midway, the items before it stay in
        ' the set.
        For Each item As T In items
            If Include(item) Then Result = True
        Next item
        Return Result
    End Function

    ''' <summary>Adds all items of an ObjectSet to the set.</summary>
    ''' <param name="itemSet">The ObjectSet containing the items to add.</param>
    ''' <returns>True if at least one item was added, False if none of the items were added.</returns>
    Public Function Include(ByVal itemSet As ObjectSet(Of T)) As Boolean
        CheckFrozen()

        ' GetItems returns a copy, so including a set into itself does not modify the collection
        ' being enumerated.
        Return Include(itemSet.GetItems())
    End Function

    ''' <summary>Removes an item from the set.</summary>
    ''' <param name="item">The item to remove.</param>
    ''' <returns>True if item was removed, False if it was not present in the set.</returns>
    Public Function Exclude(ByVal item As T) As Boolean
        CheckFrozen()

        If Contains(item) Then
            myItems.Remove(item)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>Removes a group of items from the set.</summary>
    ''' <param name="items">The group of items to remove.</param>
    ''' <returns>True if at least one item was removed, False if no item was removed.</returns>
    Public Function Exclude(ByVal items() As T) As Boolean
        CheckFrozen()

        Dim Result As Boolean
        For Each item As T In items
            If Exclude(item) Then Result = True
        Next item
        Return Result
    End Function

    ''' <summary>Removes all items of an ObjectSet from the set.</summary>
    ''' <param name="itemSet">The ObjectSet containing the items to remove.</param>
    ''' <returns>True if at least one item was removed, False if none of the items were removed.</returns>
    Public Function Exclude(ByVal itemSet As ObjectSet(Of T)) As Boolean
        CheckFrozen()

        ' The copy from GetItems also lets Exclude(Me) empty the set safely.
        Return Exclude(itemSet.GetItems())
    End Function

    ''' <summary>Checks if an item is present in the set.</summary>
    ''' <param name="item">The item to check.</param>
    ''' <returns>True if item is present in the set, False otherwise.</returns>
    Public Function Contains(ByVal item As T) As Boolean
        Return myItems.Contains(item)
    End Function
#End Region

#Region " Count "
    Public ReadOnly Property Count() As Integer
        Get
            Return myItems.Count
        End Get
    End Property

    Public Sub Clear()
        CheckFrozen()
        myItems.Clear()
    End Sub
#End Region

#Region " GetItems "
    ''' <summary>Returns a normal array with all items. The items are in no defined order.</summary>
    ''' <remarks><p class="Remarks">You can use this method to retrieve the items from the set without
    ''' knowing them in advance.</p></remarks>
    ''' <returns>All items of the set.</returns>
    Public Function GetItems() As T()
        ' For an empty set the upper bound is -1, which yields an empty array rather than an
        ' error.
        Dim Result(myItems.Count - 1) As T
        myItems.CopyTo(Result, 0)
        Return Result
    End Function
#End Region

#Region " IsFrozen "
    Public Sub Freeze()
        myIsFrozen = True
    End Sub

    Public ReadOnly Property IsFrozen() As Boolean
        Get
            Return myIsFrozen
        End Get
    End Property
#End Region

#Region " ToString "
    Public Const MaxToStringObjectCount As Integer = 100
    Public Overrides Function ToString() As String
        If Count = 0 Then Return "Empty ObjectSet"

        Dim Result As New StringBuilder
        ' The header is written before the first item. Example: 150 items give "ObjectSet with 150
        ' items: ", 100 entries, then " | ...".
        For Each item As T In myItems.Take(MaxToStringObjectCount)
            If Result.Length = 0 Then
                Result.Append("ObjectSet with ")
                Result.Append(Count.ToString("N0"))
                Result.Append(" items: ")
            Else
                Result.Append(" | ")
            End If
            If item Is Nothing Then
                Result.Append("<null>")
            Else
                Result.Append(item.ToString())
            End If
        Next item
        If Count > MaxToStringObjectCount Then Result.Append(" | ...")
        Return Result.ToString()
    End Function
#End Region

End Class
