Namespace MessageLogging
    ''' <summary>
    ''' Event arguments class for message events.
    ''' </summary>
    Public Class MessageEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' The message.
        ''' </summary>
        Private myMessage As String

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="message">The message.</param>
        Public Sub New(ByVal message As String)
            ' Nothing is rejected, but an empty message is allowed.
            If message Is Nothing Then Throw New ArgumentNullException("message")
            myMessage = message
        End Sub

        ''' <summary>
        ''' The message.
        ''' </summary>
        Public ReadOnly Property Message() As String
            Get
                Return myMessage
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Event arguments class for Error events.
    ''' </summary>
    Public Class ErrorEventArgs
        Inherits MessageEventArgs

        ''' <summary>
        ''' The exception representing the error.
        ''' </summary>
        Private myException As Exception

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="exception">The exception representing the error.</param>
        Public Sub New(ByVal exception As Exception)
            ' exception must not be Nothing, because its Message is read before anything else.
            ' LogError checks this before it constructs the instance.
            MyBase.New(exception.Message)
            myException = exception
        End Sub

        ''' <summary>
        ''' The exception representing the error.
        ''' </summary>
        Public ReadOnly Property Exception() As Exception
            Get
                Return myException
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Provides a base implementation of <see cref="IEventLogger"/> which raises
    ''' events for all messages passed via the interface.
    ''' </summary>
    Public MustInherit Class EventLoggerBase
        Implements IEventLogger

        ''' <summary>
        ''' Raised when an action is started.
        ''' </summary>
        Public Event ActionStarted As EventHandler(Of MessageEventArgs) Implements IEventLogger.ActionStarted

        ''' <summary>
        ''' Raised when an action is finished.
        ''' </summary>
        Public Event ActionFinished As EventHandler Implements IEventLogger.ActionFinished

        ''' <summary>
        ''' Raised when a message is issued, be it information or status data.
        ''' </summary>
        Public Event Message As EventHandler(Of MessageEventArgs) Implements IEventLogger.Message

        ''' <summary>
        ''' Raised when an error is issued.
        ''' </summary>
        Public Event ErrorOccurred As EventHandler(Of ErrorEventArgs) Implements IEventLogger.ErrorOccurred

        ''' <summary>
        ''' Raises the
        ''' <see cref="ActionStarted" /> event. 
        ''' </summary>
        ''' <param name="e">The <see cref="MessageEventArgs" /> instance containing the event data.</param>
        Protected Sub OnActionStarted(ByVal e As MessageEventArgs) Implements IEventLogger.OnActionStarted
            ' These members are Protected but implement IEventLogger, so outside code reaches them
            ' only through an IEventLogger reference. RaiseEvent with no subscribers does nothing.
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent ActionStarted(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the
        ''' <see cref="ActionFinished" /> event with <see cref="EventArgs.Empty" />. 
        ''' </summary>
        ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        Protected Sub OnActionFinished(ByVal e As EventArgs) Implements IEventLogger.OnActionFinished
            ' The e argument is ignored. Handlers always receive EventArgs.Empty.
            RaiseEvent ActionFinished(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="Message" /> event.
        ''' </summary>
        ''' <param name="e">The <see cref="MessageEventArgs" /> instance containing the event data.</param>
        Protected Sub OnMessage(ByVal e As MessageEventArgs) Implements IEventLogger.OnMessage
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent Message(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="ErrorOccurred" /> event.
        ''' </summary>
        ''' <param name="e">The <see cref="ErrorEventArgs" /> instance containing the event data.</param>
        Protected Sub OnErrorOccurred(ByVal e As ErrorEventArgs) Implements IEventLogger.OnErrorOccurred
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent ErrorOccurred(Me, e)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="ActionStarted">ActionStarted</see> event
        ''' with the given <see cref="MessageEventArgs" /> instance.
        ''' </summary>
        ''' <param name="message">The action’s name</param>
        Protected Sub LogActionStarted(ByVal message As String) Implements IEventLogger.LogActionStarted
            ' The check here reports the parameter name of this method rather than that of the
            ' constructor.
            If message Is Nothing Then Throw New ArgumentNullException("message")
            OnActionStarted(New MessageEventArgs(message))
        End Sub

        ''' <summary>
        ''' Raises the <see cref="ActionStarted">ActionStarted</see> event
        ''' with the given <see cref="MessageEventArgs" /> instance.
        ''' </summary>
        ''' <param name="format">The action name’s format.</param>
        ''' <param name="args">The action name’s format parameters.</param>
        Protected Sub LogActionStarted(ByVal format As String, ByVal ParamArray args() As Object)
            ' String.Format throws FormatException when the format references more arguments than
            ' are given.
            If format Is Nothing Then Throw New ArgumentNullException("format")
            LogActionStarted(String.Format(format, args))
        End Sub

        ''' <summary>
        ''' Raises the <see cref="ActionFinished">ActionFinished</see> event
        ''' with the given <see cref="EventArgs.Empty" /> instance.
        ''' </summary>
        Protected Sub LogActionFinished() Implements IEventLogger.LogActionFinished
            OnActionFinished(EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Raises the <see cref="Message">Message</see> event
        ''' with the given <see cref="MessageEventArgs" /> instance.
        ''' </summary>
        ''' <param name="message">The message.</param>
        Protected Sub LogMessage(ByVal message As String) Implements IEventLogger.LogMessage
            ' A call with a single string binds to this overload, so braces in the text are passed
            ' through as they are and are not treated as format items.
            If message Is Nothing Then Throw New ArgumentNullException("message")
            OnMessage(New MessageEventArgs(message))
        End Sub

        ''' <summary>
        ''' Raises the <see cref="Message">Message</see> event
        ''' with the given <see cref="MessageEventArgs" /> instance.
        ''' </summary>
        ''' <param name="format">The message’s format.</param>
        ''' <param name="args">The message’s format parameters.</param>
        Protected Sub LogMessage(ByVal format As String, ByVal ParamArray args() As Object)
            If format Is Nothing Then Throw New ArgumentNullException("format")
            LogMessage(String.Format(format, args))
        End Sub

        ''' <summary>
        ''' Raises the <see cref="ErrorOccurred">ErrorOccurred</see> event
        ''' with the given <see cref="ErrorEventArgs" /> instance.
        ''' </summary>
        ''' <param name="exception">The exception representing the error.</param>
        Protected Sub LogError(ByVal exception As Exception) Implements IEventLogger.LogError
            If exception Is Nothing Then Throw New ArgumentNullException("exception")
            ' The message of the ErrorEventArgs is taken from the exception message.
            OnErrorOccurred(New ErrorEventArgs(exception))
        End Sub
    End Class
End Namespace
