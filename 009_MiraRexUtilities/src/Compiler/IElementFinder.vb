Namespace Compiler

	''' <summary>
	''' Defines a method to be invoked to check a condition, but not to change 
	''' the current position of a text cursor.
	''' </summary>
	Public Interface IElementFinder

		''' <summary>
		''' Checks a condition at the current position of the text cursor,
		''' but does not advance the cursor.
		''' </summary>
		''' <param name="parser">
		''' The Parser object the text should be checked in.
		''' </param>
		''' <param name="reader">
		''' The character reader providing the text.
		''' </param>
		''' <returns>
		''' True in case the condition corresponding to this instance 
		''' could be found, false otherwise.
		''' </returns>
		Overloads Function ElementFound(ByVal parser As Parser, ByVal reader As ICharacterReader) As Boolean

		''' <summary>
		''' Specifies the object that has been found by a call to <c>ElementFound()</c>.
		''' </summary>
		''' <returns>
		''' Returns a reference to an object representing the object found
		''' by the latest call to <c>ElementFound()</c>, or a nothing
		''' reference in case no more objects matching the <c>IElementFinder</c> 
		''' could be found.
		''' </returns>
		ReadOnly Property FoundElement() As Object

	End Interface

End Namespace
