' Reads a quoted string literal for the Parser. The opening quote starts it, a doubled quote
' inside stands for one quote character, and a single quote ends it. The text without its
' delimiters becomes FoundElement.
Imports System.Text

Namespace Compiler
	Public Class StringFinder
		Implements IElementFinder				'Ein Zeichenketten-Suchobjekt

		Private myQuoteChar As Char
		Private myText As String

		'Konstruktor
		'quoteChar: Das Zeichen, welches die Zeichenkette bekrenzt:
		Public Sub New(ByVal quoteChar As Char)
			myQuoteChar = quoteChar
		End Sub
		'Das trennende Zeichen:
		Public ReadOnly Property QuoteChar() As Char
			Get
				Return myQuoteChar
			End Get
		End Property

		Public Function ElementFound(ByVal parser As Parser, ByVal reader As ICharacterReader) As Boolean Implements IElementFinder.ElementFound
			If reader.CurrentChar = myQuoteChar Then
				Dim literalBuilder As New StringBuilder
				reader.NextChar()
				Do
					If reader.CurrentChar = QuoteChar Then
						reader.NextChar()
						' With quote character ", the input "a""b" yields a"b. A lone quote ends
						' the literal and is consumed.
						If reader.CurrentChar = QuoteChar Then
							literalBuilder.Append(QuoteChar)
							reader.NextChar()
						Else
							Exit Do
						End If
					ElseIf reader.CurrentChar = ControlChars.NullChar Then
						parser.YieldExpectedError(myQuoteChar)
						myText = Nothing
						Return False
					Else
							literalBuilder.Append(reader.CurrentChar)
							reader.NextChar()
					End If
				Loop
				myText = literalBuilder.ToString()
				Return True
			Else
					Return False
			End If
		End Function

		Public ReadOnly Property FoundElement() As Object Implements IElementFinder.FoundElement
			Get
				Return myText
			End Get
		End Property

	End Class
End Namespace
