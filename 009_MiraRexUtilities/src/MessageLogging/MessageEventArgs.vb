Namespace MessageLogging


	''' <summary>
	''' Represents the method that handles an event providing a MessageEventArgs object.
	''' </summary>
	''' <param name="sender">
	''' The object calling the method.
	''' </param>
	''' <param name="e">
	''' The MessageEventArgs object.
	''' </param>
	<System.Diagnostics.CodeAnalysis.SuppressMessage( _
	  "Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly")> _
	Public Delegate Sub MessageEventHandler(ByVal sender As Object, ByVal e As MessageEventArgs)


End Namespace
