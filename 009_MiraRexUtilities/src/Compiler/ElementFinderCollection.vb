' Holds the finders that Parser tries in order, each instance at most once.
Imports MiraRex.Utilities.Collections

Namespace Compiler
	Public Class ElementFinderCollection
		Inherits UniqueReferenceItemsCollection(Of IElementFinder) 'Die Elementsucherliste

	End Class
End Namespace
