Namespace Compiler

	''' <summary>
	''' A basic interface that supports retrieval of characters one by one, 
	''' allowing to verify the end of the text
	''' </summary>
	''' <remarks>Compiler and its support classes use objects of this type 
	''' in order to enable parsing text wherever it resides in memory.</remarks>
	Public Interface ICharacterReader

		''' <summary>
		''' Returns the character at the current offset
		''' </summary>
		ReadOnly Property CurrentChar() As Char

		''' <summary>
		''' Returns the last character, or Nothing
		''' if the current offset has not yet been initialized.
		''' </summary>
		ReadOnly Property LastChar As Nullable(Of Char)

		''' <summary>
		''' Returns the current position in the full set of characters
		''' </summary>
		ReadOnly Property CurrentOffset() As Integer

		''' <summary>
		''' Returns true in case the current character is past
		''' the end of the underlying source text.
		''' </summary>
		ReadOnly Property IsAtEnd() As Boolean

		''' <summary>
		''' Increments the offset and sets the CurrentChar
		''' to the next character.
		''' </summary>
		Sub NextChar()

	End Interface

End Namespace
