''' <summary>
''' Defines a method to be implemented by all loggers in order to log all 
''' exceptions thrown within the application.
''' </summary>
Public Interface ILoggingTarget

	''' <summary>
	''' Registers an exception with the logger.
	''' </summary>
	''' <param name="ex">
	''' Represents the errors that occur during application execution.
	''' </param>
	Sub Log(ByVal ex As Exception)

End Interface
