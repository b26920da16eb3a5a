' Recognises an identifier for the Parser: a letter followed by letters or digits. It reads the
' identifier off the reader, optionally uppercases it and then exposes it through FoundElement.
Namespace Compiler
	Public Class IdentifierFinder
		Implements IElementFinder				'Sucht nach einem Bezeichner

		Private myConvertToUppercase As Boolean
		Private myFoundIdentifier As String

		'Konstruktor:
		'convertToUppercase: True, wenn der gefundene Bezeichner in Grossbuchstaben umzuwandeln ist
		Public Sub New(ByVal convertToUppercase As Boolean)
			myConvertToUppercase = convertToUppercase
		End Sub

		Public Function ElementFound(ByVal parser As Parser, ByVal reader As ICharacterReader) As Boolean Implements IElementFinder.ElementFound
			If Char.IsLetter(reader.CurrentChar) Then
				Dim identifierBuilder As New System.Text.StringBuilder
				' Consumes characters up to the first one that is not a letter or digit, so "ab1+"
				' yields "ab1" and leaves the reader on "+". With StringReader, the end of text
				' reads as ChrW(0), which also stops the loop.
				While Char.IsLetterOrDigit(reader.CurrentChar)
					identifierBuilder.Append(reader.CurrentChar)
					reader.NextChar()
				End While
				myFoundIdentifier = identifierBuilder.ToString
				If myConvertToUppercase Then myFoundIdentifier = myFoundIdentifier.ToUpper
				Return True
			Else
				' A failed match clears the previous result.
				myFoundIdentifier = String.Empty
				Return False
			End If
		End Function

		Public ReadOnly Property FoundElement() As Object Implements IElementFinder.FoundElement
			Get
				Return myFoundIdentifier
			End Get
		End Property

	End Class
End Namespace
