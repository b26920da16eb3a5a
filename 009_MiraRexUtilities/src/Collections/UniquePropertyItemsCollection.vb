Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports Microsoft.ApplicationBlocks.ExceptionManagement
Imports System.Xml.Serialization

Namespace Collections
	'Class UniquePropertyItems

	Public Class UniquePropertyItemsCollection(Of TUniqueProperty As IEquatable(Of TUniqueProperty), TItem As {Class, IUniqueProperty(Of TUniqueProperty)})
		Inherits UniqueReferenceItemsCollection(Of TItem)

		''' <summary>
		''' Runs before an item's unique property changes. A conflicting value throws
		''' NonUniqueItemException, and a value missing from ValidUniquePropertiesCollection throws
		''' ItemUniquePropertyNotInValidPropertiesException, back to the item raising the event.
		''' Otherwise the item is re-indexed under the suggested value.
		''' </summary>
		Private Sub UniquePropertyChangingHandler(ByVal sender As Object, ByVal e As UniquePropertyChangingEventArgs(Of TUniqueProperty))
			Dim changingItem As TItem = DirectCast(sender, TItem)
			' An item no longer in this list detaches the handler so it stops receiving the event.
			If MyBase.IndexOf(changingItem) < 0 Then
				If CheckChanges Then RemoveHandler changingItem.UniquePropertyChanging, AddressOf UniquePropertyChangingHandler
				Exit Sub
			End If
			Dim occupiedItem As TItem = Me(e.SuggestedValue)
			' Suggesting the value the item already holds is not a conflict.
			If occupiedItem IsNot Nothing AndAlso occupiedItem IsNot changingItem Then Throw New NonUniqueItemException(GetNonUniqueItemExceptionMessage(changingItem))
			If myValidUniquePropertiesCollection IsNot Nothing AndAlso Not myValidUniquePropertiesCollection.Contains(e.SuggestedValue) Then Throw New ItemUniquePropertyNotInValidPropertiesException("The suggested unique property value is not in the ValidUniquePropertyValuesCollection.")
			' Dictionary.Remove ignores a missing key, so items left out of the index cause no
			' error.
			myItemsByUniqueProperty.Remove(changingItem.UniquePropertyValue)
			If ShallUniquePropertyBeIndexed(e.SuggestedValue) Then myItemsByUniqueProperty.Add(e.SuggestedValue, changingItem)
			OnCollectionChanged(EventArgs.Empty)
		End Sub
		'--------------------------------------------------------------------------------
		Protected Overrides Sub ClearItems()
			' Handlers are detached only when CheckChanges is set, which matches where they were
			' attached.
			If CheckChanges Then
				For Each itm As TItem In Me
					RemoveHandler itm.UniquePropertyChanging, AddressOf UniquePropertyChangingHandler
				Next
			End If
			myItemsByUniqueProperty.Clear()
			MyBase.ClearItems()
		End Sub

		Protected Overrides Sub InsertItem(ByVal index As System.Int32, ByVal item As TItem)
			Dim countBefore As Integer = Count
			MyBase.InsertItem(index, item)
			If Count = countBefore Then Exit Sub
			' Dictionary.Add throws on an existing key; the ItemExistsAlready check in Validate is
			' what keeps the key free beforehand.
			If ShallUniquePropertyBeIndexed(item.UniquePropertyValue) Then myItemsByUniqueProperty.Add(item.UniquePropertyValue, item)
			If CheckChanges Then AddHandler item.UniquePropertyChanging, AddressOf UniquePropertyChangingHandler
		End Sub

		Protected Overrides Sub SetItem(ByVal index As System.Int32, ByVal item As TItem)
			' The old key is removed before the new one is added, so replacing an item with one of
			' equal value does not collide in the index.
			Dim existingItem As TItem = Me(index)
			'Altes Element aus Index-Liste entfernen:
			myItemsByUniqueProperty.Remove(existingItem.UniquePropertyValue)
			If CheckChanges Then RemoveHandler existingItem.UniquePropertyChanging, AddressOf UniquePropertyChangingHandler
			Try
				MyBase.SetItem(index, item)
			Finally
				' Where validation throws or skips a duplicate, the old item stays and is indexed and
				' watched again.
				If Me(index) IsNot item Then item = existingItem
				If ShallUniquePropertyBeIndexed(item.UniquePropertyValue) Then myItemsByUniqueProperty.Add(item.UniquePropertyValue, item)
				If CheckChanges Then AddHandler item.UniquePropertyChanging, AddressOf UniquePropertyChangingHandler
			End Try
		End Sub

		Protected Overrides Sub RemoveItem(ByVal index As Integer)
			myItemsByUniqueProperty.Remove(Me(index).UniquePropertyValue)
			If CheckChanges Then RemoveHandler Me(index).UniquePropertyChanging, AddressOf UniquePropertyChangingHandler
			MyBase.RemoveItem(index)
		End Sub

		''' <summary>
		''' Override this to keep values out of the index; such items stay in the list, but
		''' Item(value), Contains(value) and the duplicate check do not find them.
		''' </summary>
		Protected Overridable Function ShallUniquePropertyBeIndexed(ByVal uniquePropertyValue As TUniqueProperty) As Boolean
			Return True
		End Function
		'--------------------------------------------------------------------------------

		'--------------------------------------------------------------------------------
		'Eine Auswahl von gültigen Werten für das eindeutige Attribut zulassen.
		'Der Zugriff wird nachher für alle Threats gesperrt, damit der Inhand der Liste nicht mehr geändert
		'werden kann, was von anderen Threats abgefangen werden sollte.
		'--------------------------------------------------------------------------------

		'--------------------------------------------------------------------------------
		'Wenn die eindeutige Eigenschaft nicht zulässig ist
		'Wenn die eindeutige Eigenschaft nicht in den gültigen Eigenschaften gefunden wurde
		Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As TItem) As Boolean
			' Nothing is rejected because it cannot serve as a dictionary key.
			If item IsNot Nothing AndAlso item.UniquePropertyValue Is Nothing Then Throw New UniquePropertyNullException("The unique property of the item to add must not be Nothing.")
			If MyBase.Validate(targetIndex, item) Then
				' With no valid-values list set, any value other than Nothing is accepted.
				If myValidUniquePropertiesCollection IsNot Nothing AndAlso Not myValidUniquePropertiesCollection.Contains(item.UniquePropertyValue) Then Throw New ItemUniquePropertyNotInValidPropertiesException("This item has a unique property value which is not in the ValidUniquePropertyValuesCollection.")
				Return True
			Else
					Return False
			End If
		End Function

		Protected Overrides Function ItemExistsAlready(ByVal item As TItem) As Boolean
			' Uniqueness is judged by the property value through the index, not by item reference.
			Return (Me(item.UniquePropertyValue) IsNot Nothing)
		End Function

		Public Sub New(ByVal checkChanges As Boolean)
			MyBase.New()
			' CheckChanges is fixed at construction, so attaching and detaching handlers always
			' use the same setting.
			_CheckChanges = checkChanges
		End Sub

		Public Sub New(ByVal checkChanges As Boolean, mode As UniqueItemsCheckMode)
			MyBase.New(mode)
			_CheckChanges = checkChanges
		End Sub

		Private myItemsByUniqueProperty As New Dictionary(Of TUniqueProperty, TItem)
		Private myValidUniquePropertiesCollection As ItemReturningCollection(Of TUniqueProperty)

		Public ReadOnly Property CheckChanges As Boolean

		''' <summary>
		''' The lookup goes through the index, so values excluded by ShallUniquePropertyBeIndexed
		''' return Nothing.
		''' </summary>
		Public Overloads Default ReadOnly Property Item(ByVal uniquePropertyValue As TUniqueProperty) As TItem
			'Liefern das das Element mit der angegebenen einzigartigen Eigenschaft.
			'Falls es nicht vorhanden ist, wird Nichts geliefert.
			Get
				If myItemsByUniqueProperty.ContainsKey(uniquePropertyValue) Then
					Return myItemsByUniqueProperty(uniquePropertyValue)
				Else
						Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' Returns Nothing both when no item has the value and when the item is not a T.
		''' </summary>
		Public Function ItemTyped(Of T As {Class, TItem})(ByVal uniquePropertyValue As TUniqueProperty) As T
			Return TryCast(Me(uniquePropertyValue), T)
		End Function

		''' <summary>
		''' A missing value yields Nothing; an item of another type throws an InvalidCastException.
		''' </summary>
		Public Function GetItemStrict(Of T As TItem)(ByVal uniquePropertyValue As TUniqueProperty) As T
			'Liefert das das Element mit der angegebenen einzigartigen Eigenschaft.
			Return DirectCast(Me(uniquePropertyValue), T)
		End Function

		Public Overloads Function Contains(ByVal uniquePropertyValue As TUniqueProperty) As Boolean
			Return Me(uniquePropertyValue) IsNot Nothing
		End Function

		<Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly"), XmlIgnore()>
		Public Property ValidUniquePropertiesCollection As ItemReturningCollection(Of TUniqueProperty)
			Get
				Return myValidUniquePropertiesCollection
			End Get
			Set(ByVal value As ItemReturningCollection(Of TUniqueProperty))
				' Existing items are checked before the list is locked and stored, so a rejected
				' list leaves the previous one in place. Assigning Nothing removes the
				' restriction.
				If value IsNot Nothing Then
					'Prüfen, ob bereits vorhandene Elemente die eindeutige Eigenschaft über die aufzulistenden hinaus enthält
					For Each existingItem As TItem In Me
						If Not value.Contains(existingItem.UniquePropertyValue) Then Throw New ItemUniquePropertyNotInValidPropertiesException("This collection contains an item already having a unique property value not in the list passed.")
					Next
					'Zugriff auf die aufgelistete Eigenschaftsliste sperren, damit die Werte nicht mehr durch einen anderen Threat geändert werden können.
					value.Lock()
				End If
				myValidUniquePropertiesCollection = value
			End Set
		End Property

		Public Function GetItemsSortedByUniqueProperty() As TItem()
			Dim result As TItem()
			If Count = 0 Then
				result = New TItem() {}
			Else
				'prüfen, ob die Eigenschaft eine Sortierung unterstützt:
				If TypeOf Me(0).UniquePropertyValue Is IComparable(Of TUniqueProperty) Then
					ReDim result(0 To Count - 1)
					MyBase.CopyTo(result, 0)
					Array.Sort(result, New UniquePropertyComparer(Of TUniqueProperty, TItem))
				Else
					Throw New InvalidOperationException("Sorting is only possible if TUniqueProperty implements IComparable.")
				End If
			End If
			Return result
		End Function

		'Sucht das Element mit dem als Parameter übergebenen eindeutigen Attributwert und liefert 
		'den Index der ersten Übereinstimmung oder -1, falls nicht vorhanden.
		Public Overloads Function IndexOf(ByVal uniqueProperty As TUniqueProperty) As Integer
			' A linear scan using Equals, unlike Item, which uses the index, so it also finds
			' items excluded from indexing.
			For i As Integer = 0 To Count - 1
				If Me(i).UniquePropertyValue.Equals(uniqueProperty) Then Return i
			Next
			Return -1
		End Function

		'Implementierung eines Comparers auf die eindeutige Eigenschaft
		Private Class UniquePropertyComparer(Of TProperty As IEquatable(Of TProperty), TElement As IUniqueProperty(Of TProperty))
			Implements IComparer

			Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
				Return DirectCast(CType(x, TElement).UniquePropertyValue, IComparable(Of TProperty)).CompareTo(DirectCast(y, TElement).UniquePropertyValue)
			End Function
		End Class
		'Class: UniquePropertyComparer
	End Class
	'Class UniquePropertyItemsCollection
End Namespace
