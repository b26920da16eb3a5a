' Keeps distinct item references that must already point to this collection's parent before they
' may enter. This class only checks an item's Parent and assigns none, so callers set Parent
' first.
Namespace Collections
	Public MustInherit Class ParentBoundItemsCollection(Of TParent As Class, TItem As {Class, IParented(Of TParent)})
		Inherits UniqueReferenceItemsCollection(Of TItem)

		Protected Sub New(ByVal parent As TParent)
			MyBase.New()
			If parent Is Nothing Then Throw New ArgumentNullException("parent")
			myParent = parent
		End Sub
		Private myParent As TParent
		Public ReadOnly Property Parent As TParent
			Get
				Return myParent
			End Get
		End Property

		Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As TItem) As Boolean
			If MyBase.Validate(targetIndex, item) Then
				' An item whose Parent is another object, or is Nothing, throws rather than being
				' skipped.
				If item.Parent IsNot myParent Then Throw New InvalidOperationException("The item does not have the correct parent.") Else Return True
			Else
					Return False
			End If
		End Function
	End Class
End Namespace
