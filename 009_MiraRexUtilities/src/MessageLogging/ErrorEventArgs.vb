Namespace MessageLogging

	''' <summary>
	''' Represents the method that handles an event providing an ErrorEventArgs object.
	''' </summary>
	''' <param name="sender">
	''' The object calling the method.
	''' </param>
	''' <param name="e">
	''' The ErrorEventArgs object.
	''' </param>
	<System.Diagnostics.CodeAnalysis.SuppressMessage( _
		"Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly")> _
	Public Delegate Sub ErrorEventHandler( _
		ByVal sender As Object, ByVal e As ErrorEventArgs)

End Namespace
