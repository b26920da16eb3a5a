Namespace Collections

	''' <summary>
	''' Sets the behavior to be used in case of a key to be added to the keyed collection 
	''' already is present in the collection.
	''' </summary>
	Public Enum UniqueItemsCheckMode

		''' <summary>
		''' Throws a System.ArgumentException indicating that the item already exists.
		''' </summary>
		Strict

		''' <summary>
		''' Simply ignores the item to be added.
		''' </summary>
		IgnoreDuplicates

	End Enum

End Namespace
