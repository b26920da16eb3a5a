Namespace AdHocAnalysis

	''' <summary>
	''' A collection of <see cref="RuntimeParameterValue">runtime parameter values</see>.
	''' </summary>
	''' <remarks></remarks>
	Public Class RuntimeParameterValueCollection
		Inherits Utilities.Collections.UniquePropertyItemsCollection(Of String, RuntimeParameterValue)

	
		''' <summary>
		''' Creates a new collection of <see cref="RuntimeParameterValue">runtime parameter values</see>.
		''' </summary>
		''' <param name="checkChanges">If True the collection checks for changes in the items' properties and
		''' raises exceptions if the collection's integrity is punctured.</param>
		''' <remarks></remarks>
		Public Sub New(ByVal checkChanges As Boolean)
			' checkChanges is passed through to the base collection. Items are keyed by
			' RuntimeParameterValue.UniquePropertyValue, the input field's identifier.
			MyBase.New(checkChanges)
		End Sub

	End Class

End Namespace
