' Reads an optionally signed decimal integer for the Parser, building the value digit by digit. A
' sign with no digit after it is reported as a parser error.
Namespace Compiler
	Public Class IntegerFinder
		Implements IElementFinder				'Sucht nach einer ganzen Zahl

		Private myFoundInteger As Integer

		Public Function ElementFound(ByVal parser As Parser, ByVal reader As ICharacterReader) As Boolean Implements IElementFinder.ElementFound
			Dim negate As Boolean
			If reader.CurrentChar = "-"c Then
				negate = True
				reader.NextChar()
			ElseIf reader.CurrentChar = "+"c Then
				negate = False
				reader.NextChar()
			ElseIf Char.IsDigit(reader.CurrentChar) Then
				negate = False
			Else
					Return False
			End If
			myFoundInteger = 0
			If Char.IsDigit(reader.CurrentChar) Then
				While Char.IsDigit(reader.CurrentChar)
					' Each step multiplies by ten and adds the digit's offset from "0": for "42",
					' 0*10+4 = 4, then 4*10+2 = 42.
					myFoundInteger = myFoundInteger * 10 + AscW(reader.CurrentChar) - AscW("0"c)
					reader.NextChar()
				End While
				If negate Then myFoundInteger = -myFoundInteger
				Return True
			Else
					' After the error the function returns False, with the sign already consumed.
					parser.YieldExpectedError("Ziffer")
			End If
		End Function

		Public ReadOnly Property FoundElement() As Object Implements IElementFinder.FoundElement
			Get
				Return myFoundInteger
			End Get
		End Property

	End Class
End Namespace
