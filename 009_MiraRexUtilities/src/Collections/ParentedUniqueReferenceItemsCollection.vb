Imports System
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Namespace Collections

	''' <summary>
	''' Like ParentedItemsCollection, but without a unique-property index; duplicates are found
	''' through Contains.
	''' </summary>
	Public Class ParentedUniqueReferenceItemsCollection(Of TParent As Class, TItem As {Class, IParented(Of TParent)})
		Inherits UniqueReferenceItemsCollection(Of TItem)

		'Konstruktor:
		'parent: Das direkte Element der Liste (falls eine Beziehung Eltern-Kind des Typs
		'1:N (Liste besteht aus 0 bis n Elementen, ein Element besitzt genau ein Elternelement)besteht):
		'Die in der generischen Liste benötigten Konstruktoren einmal leer erstellen:
		Public Sub New()
			MyBase.New()
		End Sub
		Public Sub New(ByVal parent As TParent)
			MyBase.New()
			myParent = parent
		End Sub

		Private myParent As TParent
		Public ReadOnly Property Parent() As TParent
			'Eigenschaft, welche gesetzt und in den Elementen eingetragen wird, wenn das über
			'den Konstruktor gesetzte Parentelement der generischen Liste noch nicht direkt
			'festgelegt wurde; ansonsten ist myParent (als ReadOnly-Abfrageeigenschaft einfacher zu
			'verwenden).
			Get
				Return myParent
			End Get
		End Property


		Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As TItem) As Boolean
			If MyBase.Validate(targetIndex, item) Then
				' An item with no parent or with this collection's parent is accepted; any other
				' parent throws.
				If item.Parent Is Nothing OrElse item.Parent Is myParent Then
					Return True
				Else
						Throw New ItemHasParentAlreadyException("This item has a parent already.")
				End If
			Else
					Return False
			End If
		End Function

		Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TItem)
			MyBase.InsertItem(index, item)
			' The inserted item takes this collection's Parent, which may be Nothing after the
			' parameterless constructor.
			item.Parent = Parent
		End Sub

		Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TItem)
			Dim existingItem As IParented(Of TParent) = Me(index)
			MyBase.SetItem(index, item)
			Dim noParent As TParent
			existingItem.Parent = noParent
			item.Parent = Parent
		End Sub

		Protected Overrides Sub RemoveItem(ByVal index As Integer)
			Dim noParent As TParent
			' The parent is cleared before the item is removed from the list.
			Me(index).Parent = noParent
			MyBase.RemoveItem(index)
		End Sub

		Protected Overrides Sub ClearItems()
			' Every item loses its parent before the base class empties the list.
			For Each parentedItem As IParented(Of TParent) In Me
				Dim noParent As TParent
				parentedItem.Parent = noParent
			Next
			MyBase.ClearItems()
		End Sub
	End Class
End Namespace
