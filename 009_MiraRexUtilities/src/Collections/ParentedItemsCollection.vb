Imports System
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Namespace Collections

	<Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1005:AvoidExcessiveParametersOnGenericTypes")>
	Public Class ParentedItemsCollection(Of TParent As Class, TUniqueProperty As IEquatable(Of TUniqueProperty), _
														 TItem As {Class, IParented(Of TParent), IUniqueProperty(Of TUniqueProperty)})
		Inherits UniquePropertyItemsCollection(Of TUniqueProperty, TItem)

		'Die in der generischen Liste benötigten Konstruktoren einmal leer erstellen:
		Public Sub New(ByVal checkChanges As Boolean)
			MyBase.New(checkChanges)
		End Sub

		'Konstruktor:
		'parent: Das direkte Element der Liste (falls eine Beziehung Eltern-Kind des Typs
		'1:N (Liste besteht aus 0 bis n Elementen, ein Element besitzt genau ein Elternelement)besteht):
		Public Sub New(ByVal checkChanges As Boolean, ByVal parent As TParent)
			MyBase.New(CheckChanges)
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
				' An item is accepted when it has no parent or already has this collection's
				' parent; any other parent throws.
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
			' Ownership is set to this collection's Parent, which is Nothing when the list was
			' built without a parent.
			item.Parent = Parent
		End Sub

		Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TItem)
			Dim existingItem As IParented(Of TParent) = Me(index)
			MyBase.SetItem(index, item)
			Dim noParent As TParent
			' The replaced item loses its parent, set to Nothing, once it has left the list.
			existingItem.Parent = noParent
			item.Parent = Parent
		End Sub

		Protected Overrides Sub RemoveItem(ByVal index As Integer)
			Dim existingItem As IParented(Of TParent) = Me(index)
			Dim noParent As TParent
			existingItem.Parent = noParent
			MyBase.RemoveItem(index)
		End Sub

		Protected Overrides Sub ClearItems()
			' All items lose their parent before the base class empties the list and removes their
			' handlers.
			For Each parentedItem As IParented(Of TParent) In Me
				Dim noParent As TParent
				parentedItem.Parent = noParent
			Next
			MyBase.ClearItems()
		End Sub
	End Class
End Namespace
