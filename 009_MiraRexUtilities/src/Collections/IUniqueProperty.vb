Namespace Collections

	''' <summary>
	''' Implemented by classes that should be kept without duplicates in sets 
	''' where several of the instances should not have the property value
	''' </summary>
	''' <typeparam name="TProperty">The non-null property type to be 
	''' checked for uniqueness.</typeparam>
	''' <remarks>
	''' Implement this interface in order to avoid duplicate instances.
	''' </remarks>
	Public Interface IUniqueProperty(Of TProperty As IEquatable(Of TProperty))

		''' <summary>
		''' Called before a new unique property value will be assigned
		''' to an instance.
		''' </summary>
		Sub OnUniquePropertyChanging(e As UniquePropertyChangingEventArgs(Of TProperty))

		''' <summary>
		''' Called after a new unique property value has been assigned
		''' to an instance.
		''' </summary>
		Sub OnUniquePropertyChanged(e As EventArgs)

		''' <summary>
		''' Returns the property value that needs to be unique
		''' </summary>
		ReadOnly Property UniquePropertyValue() As TProperty

		''' <summary>Raised before a new unique property value will be assigned</summary>
		Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of TProperty))

		''' <summary>Raised after a new unique property value has been assigned</summary>
		Event UniquePropertyChanged As EventHandler

	End Interface

End Namespace
