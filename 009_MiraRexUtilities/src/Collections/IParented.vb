Namespace Collections

	''' <summary>
	''' Provides the implementation for an object that has a parent instance
	''' </summary>
	''' <typeparam name="TParent">The non-null type of the parent instance</typeparam>
	Public Interface IParented(Of TParent)

		''' <summary>Called after the parent changed</summary>
		Sub OnParentChanged(e As EventArgs)

		''' <summary>The parent instance</summary>
		Property Parent() As TParent

		''' <summary>Raised after the parent changed</summary>
		Event ParentChanged As EventHandler

	End Interface

End Namespace
