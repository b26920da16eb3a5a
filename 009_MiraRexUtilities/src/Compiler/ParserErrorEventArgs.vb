Namespace Compiler
	''' <summary>
	''' Carries the error text together with the reader, so handlers can report the position through
	''' CurrentOffset.
	''' </summary>
	Public Class ParserErrorEventArgs
		Inherits EventArgs			'Die zusätzlichen Parameterinformationen zum Parser-Ereignis ParserError

		Private myMessage As String
		Private myReader As ICharacterReader

		'Konstruktor
		'message: Die Meldung, welche die aufgetretene Fehlersituation beschreibt
		'reader: Das aktuelle Leseobjekt:
		Public Sub New(ByVal message As String, ByVal reader As ICharacterReader)
			' An empty message is rejected just like Nothing, with ArgumentNullException in both
			' cases.
			If message Is Nothing OrElse message.Length = 0 Then Throw New ArgumentNullException("message")
			If reader Is Nothing Then Throw New ArgumentNullException("reader")
			myMessage = message
			myReader = reader
		End Sub
		'Die Fehlermeldung, welche die aufgetretene Fehlersituation beschreibt:
		Public ReadOnly Property Message() As String
			Get
				Return myMessage
			End Get
		End Property
		'Das aktuelle Leseobjekt:
		Public ReadOnly Property Reader() As ICharacterReader
			Get
				Return myReader
			End Get
		End Property

	End Class
End Namespace
