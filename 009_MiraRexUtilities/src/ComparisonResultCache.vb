''' <summary>
''' Stores results for ordered pairs. A lookup also finds the reversed pair and negates its
''' result, so one entry answers both orders.
''' </summary>
Public Class ComparisonResultCache(Of T)		'Eine Liste von bereits verglichene Elementpaaren und
	'deren Ergebnis

	Private myComparer As IEqualityComparer(Of T)

	'Konstruktor
	'comparer: Der Vergleicher, mittels dem geprüft wird, ob zwei Elemente als
	'gleich gelten:
	Public Sub New(ByVal comparer As IEqualityComparer(Of T))
		If comparer Is Nothing Then Throw New ArgumentNullException("comparer")
		myComparer = comparer
	End Sub

	Private Structure Pair(Of TPair)				'Eine Datenstruktur, welche einen Schlüssel
		'aus zwei Elementen bildet
		'Konstruktor
		'item1: Das erste Element:
		'item2: Das zweite Element
		'comparer: Der Vergleicher, welcher zum Vergleichen von item1 und item2
		'(bzw. deren Inhalten) verwendet werden soll:
		Public Sub New(ByVal item1 As TPair, ByVal item2 As TPair, ByVal comparer As IEqualityComparer(Of TPair))
			If item1 Is Nothing Then Throw New ArgumentNullException("item1")
			If item2 Is Nothing Then Throw New ArgumentNullException("item2")
			If comparer Is Nothing Then Throw New ArgumentNullException("comparer")
			myItem1 = item1
			myItem2 = item2
			myComparer = comparer
		End Sub

		Private myItem1 As TPair				'Das erste Element
		Private myItem2 As TPair				'Das zweite Element
		Private myComparer As IEqualityComparer(Of TPair) 'Der Vergleicher
		'Das erste Element
		Public ReadOnly Property Item1() As TPair
			Get
				Return myItem1
			End Get
		End Property

		'Das zweite Element
		Public ReadOnly Property Item2() As TPair
			Get
				Return myItem2
			End Get
		End Property

		'Den Hashcode über beide Elemente bilden
		Public Overrides Function GetHashCode() As Integer
			' XOR makes the hash the same for (a, b) and (b, a), but Equals compares position
			' by position, so both orders remain distinct keys.
			Return myComparer.GetHashCode(myItem1) Xor myComparer.GetHashCode(myItem2)
		End Function

		'Prüft, ob eine Instanz von Pair gleich einem zweiten Objekt ist, indem
		'die Elemente verglichen werden:
		Public Overrides Function Equals(ByVal obj As Object) As Boolean
			' Both items are compared with this pair's comparer; an object that is not a
			' Pair(Of TPair) throws an InvalidCastException.
			Dim comparedPair As Pair(Of TPair) = DirectCast(obj, Pair(Of TPair))
			Return myComparer.Equals(myItem1, comparedPair.Item1) AndAlso _
					 myComparer.Equals(myItem2, comparedPair.Item2)
		End Function

	End Structure
	Private cache As New Dictionary(Of Pair(Of T), Integer)
	Public Sub Add(ByVal item1 As T, ByVal item2 As T, ByVal result As Integer)
		'Resultat, welches zwei Elementen zugeordnet wird:
		'item1: Das erste Element
		'item2: Das zweite Element
		'result: Das Vergleichsresultat, welches angibt, welches Element als kleiner
		'gilt:
		'-1, falls item1 < item2
		'0, falls item1 == item2
		'1, falls item1 > item2
		If item1 Is Nothing Then Throw New ArgumentNullException("item1")
		If item2 Is Nothing Then Throw New ArgumentNullException("item2")
		' Only -1, 0 and 1 are accepted, so the negation in Retrieve always yields a valid
		' result.
		If result < -1 Or result > 1 Then Throw New ArgumentOutOfRangeException("result", "result must be -1, 0, or 1)")
		' Adding the same ordered pair twice throws from Dictionary.Add; adding (b, a) after
		' (a, b) is allowed.
		cache.Add(New Pair(Of T)(item1, item2, myComparer), result)
	End Sub

	<System.Diagnostics.CodeAnalysis.SuppressMessage(
	   "Microsoft.Design", "CA1045:DoNotPassTypesByReference", MessageId:="2#")>
	Public Function Retrieve(ByVal item1 As T, ByVal item2 As T, ByRef result As Integer) As Boolean
		'Das Vergleichsergebnis der beiden übergebenen Elementen zurückliefern
		'Rückgabewert: Das Ergebnis, welches angibt, ob das erste Element als
		'kleiner als das zweite gilt:
		'-1, falls item1 < item2
		'0, falls item1 == item2
		'1, falls item1 > item2 
		Dim par As New Pair(Of T)(item1, item2, myComparer)
		If cache.ContainsKey(par) Then
			result = cache(par)
			Return True
		End If
		' Checks the reversed order: after Add(a, b, -1), Retrieve(b, a) sets result to 1.
		par = New Pair(Of T)(item2, item1, myComparer)
		If cache.ContainsKey(par) Then
			result = -cache(par)
			Return True
		End If
		' result is left unchanged when neither order is cached.
		Return False
	End Function

End Class
