Imports System.Collections.Generic
Imports System
Imports System.Collections

Namespace Collections

	''' <summary>
	''' Filters sourceData lazily. Each enumeration calls sourceData.GetEnumerator again, so later
	''' changes in the source show on the next pass. A Nothing filter lets every element through.
	''' </summary>
	Public Class FilteringEnumerable(Of TData)
		Implements IEnumerable(Of TData)

		Private Class Enumerator
			Implements IEnumerator(Of TData)
			'Innere Klasse, welche die Liste filtert

			'Konstruktor:
			'sourceData: Die zu filternde oder zu transformierende Datenliste:
			Friend Sub New(ByVal sourceData As IEnumerable(Of TData), ByVal filter As Func(Of TData, Boolean))
				If sourceData Is Nothing Then Throw New ArgumentNullException("sourceData")
				myFilter = filter
				mySourceEnumerator = sourceData.GetEnumerator
			End Sub

			Private myFilter As Func(Of TData, Boolean)			'Ein Filter, welcher angibt, ob ein 
			'Element angezeigt werden soll
			Private mySourceEnumerator As IEnumerator(Of TData)	'Der Enumerator der zu 
			'filternden Liste
			Public ReadOnly Property Current() As TData Implements IEnumerator(Of TData).Current
				Get
					' After Dispose this returns Nothing (default TData) instead of throwing.
					If mySourceEnumerator Is Nothing Then Return Nothing
					Return mySourceEnumerator.Current
				End Get
			End Property	'Eigenschaft Current

			Private ReadOnly Property Current1() As Object Implements System.Collections.IEnumerator.Current
				Get
					Return Current
				End Get
			End Property

			Public Sub Reset() Implements System.Collections.IEnumerator.Reset
				' Reset only works as far as the source enumerator supports it.
				mySourceEnumerator.Reset()
			End Sub									'Sub Reset

			Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
				Do
					' Skips rejected elements until one passes or the source ends; the filter runs
					' once for each element it reaches.
					If Not mySourceEnumerator.MoveNext() Then Return False
					If myFilter Is Nothing OrElse myFilter.Invoke(mySourceEnumerator.Current) Then Return True
				Loop
			End Function									'End Function MoveNext


			Private disposedValue As Boolean = False		' Erkennung von überflüssigen Aufrufen sowie zur Bereinigung

			' IDisposable
			Protected Overridable Sub Dispose(ByVal disposing As Boolean)
				If Not Me.disposedValue Then
					If disposing Then
						If mySourceEnumerator IsNot Nothing Then
							mySourceEnumerator.Dispose()
							mySourceEnumerator = Nothing
						End If
					End If
				End If
				Me.disposedValue = True
			End Sub

#Region "IDisposable Support"
			' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
			Public Sub Dispose() Implements IDisposable.Dispose
				Me.Dispose(True)
			End Sub
#End Region

		End Class										'Class Enumerator



		Private mySourceData As IEnumerable(Of TData)		'Die zu filternde oder zu transformierende Datenliste
		Private myFilter As Func(Of TData, Boolean)	'Die anzuwendende Filterfunktion

		'Konstruktor:
		'sourceData: Die zu filternde oder zu transformierende Datenliste:
		Public Sub New(ByVal sourceData As IEnumerable(Of TData), ByVal filter As Func(Of TData, Boolean))
			' filter may be Nothing, in which case no element is filtered out.
			If sourceData Is Nothing Then Throw New ArgumentNullException("sourceData")
			mySourceData = sourceData
			myFilter = filter
		End Sub

		'Einen Enumerator auf die gefilterte Datenliste erstellen:
		Public Function GetEnumerator() As IEnumerator(Of TData) Implements System.Collections.Generic.IEnumerable(Of TData).GetEnumerator
			Return New Enumerator(mySourceData, myFilter)
		End Function

		Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
			Return New Enumerator(mySourceData, myFilter)
		End Function


	End Class											'Class FilteringEnumerable
End Namespace
