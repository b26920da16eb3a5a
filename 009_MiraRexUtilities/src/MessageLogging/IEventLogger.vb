Namespace MessageLogging

	''' <summary>
	''' Defines a set of events and methods to push messages on asynchronous action progress.
	''' </summary>
	Public Interface IEventLogger

		''' <summary>
		''' Raised when the logged process starts.
		''' </summary>
		Event ActionStarted As EventHandler(Of MessageEventArgs)

		''' <summary>
		''' Instructs the event logger to reflect the start of an asynchronous process.
		''' </summary>
		''' <param name="e">
		''' Contains arguments for the ActionStarted event, particularly the message to be displayed.
		''' </param>
		Sub OnActionStarted(ByVal e As MessageEventArgs)

		''' <summary>
		''' Raised when the logged process finishes, successfully or unsuccessfully.
		''' </summary>
		Event ActionFinished As EventHandler

		''' <summary>
		''' Instructs the event logger to reflect the success or failure of an asynchronous process.
		''' </summary>
		''' <param name="e">
		''' Empty by specifications.
		''' </param>
		Sub OnActionFinished(ByVal e As EventArgs)

		''' <summary>
		''' Raised when the logged process raises a message.
		''' </summary>
		Event Message As EventHandler(Of MessageEventArgs)

		''' <summary>
		''' Instructs the event logger to reflect a message during an asynchronous process.
		''' </summary>
		''' <param name="e">
		''' Contains arguments for the Message event, particularly the message to be displayed.
		''' </param>
		Sub OnMessage(ByVal e As MessageEventArgs)

		''' <summary>
		''' Raised when the logged process raises an exception.
		''' </summary>
		Event ErrorOccurred As EventHandler(Of ErrorEventArgs)

		''' <summary>
		''' Instructs the event logger to reflect an exception during an asynchronous process.
		''' </summary>
		''' <param name="e">
		''' Contains arguments for the ErrorOccurred event, particularly the exception to be displayed.
		''' </param>
		Sub OnErrorOccurred(ByVal e As ErrorEventArgs)

		''' <summary>
		''' Allows to log the start of an asynchronous process to this event logging instance.
		''' </summary>
		''' <param name="message">
		''' The message to be displayed.
		''' </param>
		Sub LogActionStarted(ByVal message As String)

		''' <summary>
		''' Allows to log the success or failure of an asynchronous process to this event 
		''' logging instance.
		''' </summary>
		Sub LogActionFinished()

		''' <summary>
		''' Allows to log a message to this event logging instance.
		''' </summary>
		''' <param name="message">
		''' The message to be displayed.
		''' </param>
		Sub LogMessage(ByVal message As String)

		''' <summary>
		''' Allows to log an exception to this event logging instance.
		''' </summary>
		''' <param name="exception">
		''' The exception to be displayed.
		''' </param>
		Sub LogError(ByVal exception As Exception)

	End Interface

End Namespace
