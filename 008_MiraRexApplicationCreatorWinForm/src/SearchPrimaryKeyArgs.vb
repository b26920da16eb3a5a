''' <summary>
''' Wraps one Table, rejected at construction if Nothing and exposed read-only.
''' </summary>
Public Class SearchPrimaryKeyArgs

	Private myTable As Table

	Public Sub New(ByVal table As Table)
		If table Is Nothing Then Throw New ArgumentNullException("table")
		myTable = table
	End Sub

	Public ReadOnly Property Table As Table
		Get
			Return myTable
		End Get
	End Property

End Class
