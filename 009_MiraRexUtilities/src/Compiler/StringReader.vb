Namespace Compiler
	Public Class StringReader
		Implements ICharacterReader		'Characterweises Lesen aus einer Zeichenfolge

		Private myText As String			'Die Zeichenfolge, aus der gelesen werden soll
		Private myIndex As Integer		'Der Index des als nächstes zu lesenden Zeichens

		'Konstruktor
		'text: Die Zeichenfolge, die zu lesen ist:
		Public Sub New(ByVal text As String)
			If text Is Nothing Then Throw New ArgumentNullException("text")
			myText = text
		End Sub
		'Das aktuelle Zeichen (Nothing bedeutet: Ende erreicht):
		Public ReadOnly Property CurrentChar() As Char Implements ICharacterReader.CurrentChar
			Get
				' Past the end the getter returns the default Char (NullChar), which the finders
				' treat as end of text.
				If myIndex < myText.Length Then Return myText.Chars(myIndex)
			End Get
		End Property
		'Das nächste Zeichen lesen:
		Public Sub NextChar() Implements ICharacterReader.NextChar
			' At the end the index stays at myText.Length, so it never exceeds the text length.
			If myIndex < myText.Length Then myIndex += 1
		End Sub
		'Die Position im zu lesenden Text:
		Public ReadOnly Property CurrentOffset() As Integer Implements ICharacterReader.CurrentOffset
			Get
				Return myIndex
			End Get
		End Property
		'True, falls am Ende angelangt, False sonst:
		Public ReadOnly Property IsAtEnd() As Boolean Implements ICharacterReader.IsAtEnd
			Get
				Return myIndex >= myText.Length
			End Get
		End Property
		'Das letzte gelesene Zeichen:
		Public ReadOnly Property LastChar() As Char? Implements ICharacterReader.LastChar
			Get
				' Before the first NextChar there is no previous character and Nothing is
				' returned.
				If myIndex > 0 Then Return myText.Chars(myIndex - 1)
			End Get
		End Property

	End Class
End Namespace
