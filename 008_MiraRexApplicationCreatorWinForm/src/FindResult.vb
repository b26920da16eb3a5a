' Read-only outcome of a find operation: a result type plus either the found primary keys or a
' DataAccessor. The key constructors route through NewPrimaryKeys, which turns an empty key set
' into Canceled, while the accessor constructor sets DataAccessorReturned. The typed getters throw
' InvalidOperationException unless ResultType matches, so callers check ResultType first.
Option Explicit On 
Option Strict On

Public Class FindResult

#Region "Typedefs"
	Public Enum FindResultType
		KeyFound
		Canceled
		NewRowRequested
		DataAccessorReturned
	End Enum
#End Region

#Region "Construction"
	''' <summary>
	''' Only for results without payload. KeyFound is refused here because it needs keys, so the key
	''' constructors are the only way to get it.
	''' </summary>
	Friend Sub New(ByVal resultType As FindResultType)
		If resultType = FindResultType.KeyFound Then _
			Throw New InvalidOperationException("KeyFound kann nur zusammen mit einem PrimaryKey angegeben werden.")
		myResultType = resultType
	End Sub

	Friend Sub New(ByVal allFoundPrimaryKeys() As Guid)
		If allFoundPrimaryKeys Is Nothing Then _
			Throw New ArgumentNullException("allFoundPrimaryKeys")
		NewPrimaryKeys(allFoundPrimaryKeys)
	End Sub

	Friend Sub New(ByVal partialPrimaryKeys As System.Collections.Generic.List(Of Guid))
		If partialPrimaryKeys Is Nothing Then _
			Throw New ArgumentNullException("partialPrimaryKeys")
		' An empty list gives an empty array, and the result is Canceled.
		Dim AllFoundPrimaryKeys(partialPrimaryKeys.Count - 1) As Guid
		' For three keys the array has bounds 0 to 2, and Index walks 0, 1, 2 in list order.
		Dim Index As Integer = AllFoundPrimaryKeys.GetLowerBound(0)
		For Each Key As Guid In partialPrimaryKeys
			AllFoundPrimaryKeys(Index) = Key
			Index = Index + 1
		Next
		NewPrimaryKeys(AllFoundPrimaryKeys)
	End Sub

	Friend Sub New(ByVal accessor As DataAccessor)
		If accessor Is Nothing Then _
			Throw New ArgumentNullException("accessor")
		myResultType = FindResultType.DataAccessorReturned
		myAccessor = accessor
	End Sub
#End Region

#Region "Properties"
	Private myResultType As FindResultType
	Public ReadOnly Property ResultType() As FindResultType
		Get
			Return myResultType
		End Get
	End Property

	Private myFoundPrimaryKeys() As Guid
	Public ReadOnly Property FoundPrimaryKey() As Guid
		Get
			If myResultType = FindResultType.KeyFound Then
				' Only the first key is returned even when several were found;
				' GetAllFoundPrimaryKeys gives them all.
				Return myFoundPrimaryKeys(0)
			Else
				Throw New InvalidOperationException("FoundPrimaryKey kann nur beim ResultType KeyFound verwendet werden.")
			End If
		End Get
	End Property

	Public Function GetAllFoundPrimaryKeys() As Guid()
		' Results built without keys leave the array Nothing, so an empty array is returned
		' instead. Otherwise a clone keeps callers from changing the stored keys.
		If myFoundPrimaryKeys Is Nothing Then
			Return New Guid() {}
		End If
		Return CType(myFoundPrimaryKeys.Clone(), Guid())
	End Function

	Private myAccessor As DataAccessor
	Public ReadOnly Property Accessor() As DataAccessor
		Get
			If myResultType = FindResultType.DataAccessorReturned Then
				Return myAccessor
			Else
				Throw New InvalidOperationException("Reader kann nur bei ResultType DataReaderReturned verwendet werden.")
			End If
		End Get
	End Property
#End Region

	Private Sub NewPrimaryKeys(ByVal allFoundPrimaryKeys() As Guid)
		If allFoundPrimaryKeys Is Nothing Then _
			Throw New ArgumentNullException("allFoundPrimaryKeys")
		' An empty key list means nothing was chosen, so it is not reported as KeyFound.
		If allFoundPrimaryKeys.Length = 0 Then
			myResultType = FindResultType.Canceled
		Else
			myResultType = FindResultType.KeyFound
		End If
		myFoundPrimaryKeys = allFoundPrimaryKeys
	End Sub

End Class
