' Refuses duplicate items. Validate runs the base check first, then asks the subclass's
' ItemExistsAlready what counts as a duplicate, by reference or by unique property.
' UniquenessCheckMode then decides the outcome: Strict throws NonUniqueItemException, and
' IgnoreDuplicates returns False so the item is quietly skipped.
Imports System
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Namespace Collections
	Public MustInherit Class UniqueItemsCollection(Of TItem As Class)
		Inherits NonNullItemsCollection(Of TItem)

		Private myUniquenessCheckMode As UniqueItemsCheckMode = UniqueItemsCheckMode.Strict

		Protected Sub New()
			MyBase.New()
		End Sub

		Protected Sub New(ByVal mode As UniqueItemsCheckMode)
			myUniquenessCheckMode = mode
		End Sub

		Public ReadOnly Property UniquenessCheckMode As UniqueItemsCheckMode
			Get
				Return myUniquenessCheckMode
			End Get
		End Property
		Protected Overridable Function GetNonUniqueItemExceptionMessage(ByVal item As TItem) As String
			Return "This item exists already in this collection."
		End Function

		Protected MustOverride Function ItemExistsAlready(ByVal item As TItem) As Boolean
		Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As TItem) As Boolean
			If MyBase.Validate(targetIndex, item) Then
				' An index at or past Count is an insert and is always checked. Otherwise only a
				' different item is checked, so writing an item back at its own index, for example
				' SetItem(1, Me(1)) with Count 3, never counts as a duplicate of itself.
				If targetIndex >= Count OrElse item IsNot Me(targetIndex) Then
					'Das Element nur hinzufügen, falls es noch nicht in der Liste vorhanden ist:
					If ItemExistsAlready(item) Then
						Select Case UniquenessCheckMode
							Case UniqueItemsCheckMode.Strict
								Throw New NonUniqueItemException(GetNonUniqueItemExceptionMessage(item))
							Case UniqueItemsCheckMode.IgnoreDuplicates
								Return False
						End Select
					Else
							Return True
					End If
				End If
			Else
					Return False
			End If
		End Function

		Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As TItem)
			MyBase.InsertItem(index, item)
		End Sub

		Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As TItem)
			MyBase.SetItem(index, item)
		End Sub
	End Class
End Namespace
