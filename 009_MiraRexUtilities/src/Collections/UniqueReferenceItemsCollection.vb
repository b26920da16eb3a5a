Imports System
Imports Microsoft.ApplicationBlocks.ExceptionManagement

Namespace Collections
	'Eine Liste, in welcher jeder Eintrag genau einmal eingerichtet ist.
	Public Class UniqueReferenceItemsCollection(Of TItem As Class)
		Inherits UniqueItemsCollection(Of TItem)

		'Neue Instanz zuweisen:
		Public Sub New()
			MyBase.New()
		End Sub

		Public Sub New(ByVal mode As UniqueItemsCheckMode)
			MyBase.New(mode)
		End Sub

		''' <summary>
		''' An item counts as present when Contains finds it in the list.
		''' </summary>
		Protected Overrides Function ItemExistsAlready(ByVal item As TItem) As Boolean
			Return Contains(item)
		End Function
	End Class
End Namespace
