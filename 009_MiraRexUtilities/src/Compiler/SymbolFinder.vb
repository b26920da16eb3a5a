' Returns a one-character symbol: any character that is not a letter, a digit or ChrW(0) is stored
' and consumed.
Namespace Compiler
	Public Class SymbolFinder
		Implements IElementFinder				'Sucht nach einem Symbol

		Private myFoundSymbol As Char

		Public Function ElementFound(ByVal parser As Parser, ByVal reader As ICharacterReader) As Boolean Implements IElementFinder.ElementFound
			' ChrW(0) marks the end of text, so no symbol is produced there.
			If reader.CurrentChar = ControlChars.NullChar OrElse Char.IsLetterOrDigit(reader.CurrentChar) Then Return False
			myFoundSymbol = reader.CurrentChar
			reader.NextChar()
			Return True
		End Function

		Public ReadOnly Property FoundElement() As Object Implements IElementFinder.FoundElement
			Get
				Return myFoundSymbol
			End Get
		End Property

	End Class
End Namespace
