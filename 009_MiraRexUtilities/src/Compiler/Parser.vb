Imports MiraRex.Utilities.Collections

Namespace Compiler
	Public Class Parser				'Parserklasse


		''' <summary>
		''' Raised only after LastErrorMessage has been updated to the new message.
		''' </summary>
		Public Event ParserError As EventHandler(Of ParserErrorEventArgs)		'Wird ausgelöst, wenn der Text,
		'welcher jetzt ansteht, nicht erkannt oder an der aktuellen Stelle nicht erwartet wird.
		Protected Sub OnParserError(ByVal e As ParserErrorEventArgs)		'Ereignis ParserError auslösen
			If e Is Nothing Then Throw New ArgumentNullException("e")
			' Stored before raising the event so handlers reading LastErrorMessage already see
			' this error.
			myLastErrorMessage = e.Message
			RaiseEvent ParserError(Me, e)
		End Sub										'End Sub OnParserError

		'Konstruktor
		'reader: Das Leseobjekt, welches aus dem zu analysierenden Text numerische und
		'Textsymbole und Zeichenketten herauslesen kann  
		Public Sub New(ByVal reader As ICharacterReader)
			If reader Is Nothing Then Throw New ArgumentNullException("reader")
			myReader = reader
		End Sub												'Sub New
		Private myReader As ICharacterReader 'Das Leseobjekt für Zeichenketten
		'numerische Werte oder Symbole: 
		Private myFoundElementIndex As Integer = -1			'Der Index des Elementtyps
		'Der Index des Elementtyps oder 
		'-1, falls es sich nicht um ein
		'erkanntes Element handelt
		Private myFoundElement As Object					'Der Wert des aktuell erkannten
		'Elements oder Nichts, wenn
		'es sich nicht um ein erkanntes
		'Element handelt
		Private myLastErrorMessage As String = String.Empty	'Die letzte Fehlermeldung
		Protected Sub SetFoundElement(ByVal foundElement As Object)
			'Das gefundene Element festlegen
			myFoundElement = foundElement			'Das gefundene Element auf den
			'übergebenen Wert setzen
		End Sub												'Sub SetFoundElement
		Public ReadOnly Property ElementFinders As New ElementFinderCollection
		''' <summary>
		''' Finders are tried in list order and the first match wins. If none matches, the index is
		''' -1 and FoundElement is Nothing. Characters a failing finder has already consumed are not
		''' given back.
		''' </summary>
		Public Function NextSymbol() As Boolean				'Sucht nach einem Symbol
			'und liefert True, falls eines
			'gefunden wurde 
			'Leerraum entfernen:
			While Char.IsWhiteSpace(myReader.CurrentChar)
				myReader.NextChar()
			End While
			' Counts along with the loop so FoundElementIndex is the position of the matching
			' finder in ElementFinders.
			myFoundElementIndex = 0
			For Each elementSucher As IElementFinder In ElementFinders
				If elementSucher.ElementFound(Me, myReader) Then
					myFoundElement = elementSucher.FoundElement
					Return True
				End If
				myFoundElementIndex += 1
			Next
			myFoundElementIndex = -1
			myFoundElement = Nothing
			Return False
		End Function

		Public ReadOnly Property FoundElementIndex() As Integer
			Get
				Return myFoundElementIndex
			End Get								'Eigenschaft Get
		End Property								'Eigenschaft FoundElementIndex

		Public ReadOnly Property FoundElement() As Object
			Get
				Return myFoundElement
			End Get									'Eigenschaft Get
		End Property								'Eigenschaft FoundElement

		Public Sub YieldError(ByVal message As String)			'Eine Fehlermeldung ausgeben
			OnParserError(New ParserErrorEventArgs(message, myReader))
		End Sub										'Sub YieldError

		Public Sub YieldExpectedError(ByVal elementType As String)	'Ausgabe der Meldung, dass 
			'ein bestimmter Elementtyp
			'erwartet wird
			YieldError(elementType & " erwartet.")
		End Sub											'Sub YieldExpectedError

		Public ReadOnly Property LastErrorMessage() As String
			Get
				Return myLastErrorMessage
			End Get									'Eigenschaft Get
		End Property								'Eigenschaft LastErrorMessage

		''' <summary>
		''' True only when the last NextSymbol found nothing and the reader has no characters left;
		''' before any NextSymbol call the index is -1, so only the reader decides.
		''' </summary>
		Public Function IsAtEnd() As Boolean			'Erkennt das Ende und liefert 
			'True, wenn alle Zeichen gelesen wurden
			Return FoundElementIndex < 0 AndAlso myReader.IsAtEnd
		End Function								'End Function IsAtEnd

		Public Function EndExpected() As Boolean		'Liefern als Rückgabewert True, 
			'falls am Textende angekommen
			'wurde und als von der Funktion
			'nextSymbol schon angelegter 
			'Rückgabewert der Funktion, 
			'welcher immer dann den Wert 
			'False hat, wenn die Funktion 
			'nextSymbol kein Symbol liefert
			'Ansonsten wird ein Fehler des
			'Parsers ausgelöst und als 
			'Rückgabewert der Funktion False
			'geliefert
			If IsAtEnd() Then Return True
			' Raises the error "Ende erwartet." and the function then returns False.
			YieldExpectedError("Ende")
		End Function								'End Function EndExpected
	End Class 									'Class Parser
End Namespace
