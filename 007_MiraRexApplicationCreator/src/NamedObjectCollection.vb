Option Strict On
Option Explicit On
Option Infer Off

Imports MiraRex.Utilities.Collections

''' <summary>
''' Items are unique by Name within the collection, and each item is tied to a parent of type
''' TParent.
''' </summary>
Public MustInherit Class NamedObjectCollection(Of TParent As Class, TItem As {Class, INamedObject, IParented(Of TParent)})
    Inherits ParentedItemsCollection(Of TParent, String, TItem)

    ''' <summary>
    ''' This flag is set by every CollectionChanged event so that MaxNameLength is recomputed lazily
    ''' on its next read.
    ''' </summary>
    Private myRecalculateMaxNameLength As Boolean

    Private Sub NamedObjectCollection_CollectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.CollectionChanged
        myRecalculateMaxNameLength = True
    End Sub

    Protected Overrides Function GetNonUniqueItemExceptionMessage(item As TItem) As String
        Dim result As String = String.Format(
                   "An element named '{0}' exists already in this collection.", item.Name)
        Return result
    End Function

    Protected Sub New(ByVal checkChanges As Boolean, parent As TParent)
        MyBase.New(checkChanges, parent)
    End Sub

    ''' <summary>
    ''' Überprüft, ob ein Element <paramref name="item"/> mit selbem Namen wie item bereits in der Collection vorhanden ist.
    ''' </summary>
    Protected Overrides Function ItemExistsAlready(ByVal item As TItem) As Boolean
        ' The scan is linear and compares names with the = operator, so each check costs time
        ' proportional to the item count.
        For Each existingItem As TItem In Me
            If existingItem.Name = item.Name Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' The first item whose name matches is returned, or Nothing when no item has that name.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal name As String) As TItem
        Get
            For Each existingItem As TItem In Me
                If existingItem.Name = name Then Return existingItem
            Next

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property MaxNameLength As Integer
        Get
            ' The length is recomputed only after a change; for the names "Id" and "Customer" it
            ' becomes 8, and an empty collection gives 0.
            If myRecalculateMaxNameLength Then
                myMaxNameLength = 0

                For Each item As TItem In Me
                    Dim temp As Integer = item.Name.Length()
                    If temp > myMaxNameLength Then myMaxNameLength = temp
                Next

                myRecalculateMaxNameLength = False
            End If

            Return myMaxNameLength
        End Get
    End Property

    Private myMaxNameLength As Integer
End Class

''' <summary>
''' This fixes the parent type to DatabaseDefinition for collections owned by a database definition.
''' </summary>
Public MustInherit Class DatabaseBoundCollection(Of TItem As {Class, IParented(Of DatabaseDefinition), INamedObject})
    Inherits NamedObjectCollection(Of DatabaseDefinition, TItem)

    Protected Sub New(ByVal checkChanges As Boolean, parent As DatabaseDefinition)
        MyBase.New(checkChanges, parent)
    End Sub
End Class
