''' <summary>
''' Base class of the data importers. ImportData runs BeforeImport, DoImport and AfterImport and
''' reports its progress through the events ActionStarted, LogMessage, ErrorMessage and
''' ActionFinished. Abort asks a running import to stop.
''' </summary>
Public MustInherit Class DataImporterBase

    ''' <summary>
    ''' Provides the text of a progress message.
    ''' </summary>
    Public Class MessageEventArgs
        Inherits MiraRex.Utilities.MessageLogging.MessageEventArgs

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Private myDBFactory As IDBFactory
    Private myAborted As Boolean

    Protected Sub New()
    End Sub

    Protected Sub New(ByVal dbFactory As IDBFactory)
        If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
        myDBFactory = dbFactory
    End Sub

    ''' <summary>
    ''' The factory given to the constructor; Nothing for importers made without one.
    ''' </summary>
    Protected ReadOnly Property DBFactory() As IDBFactory
        Get
            Return myDBFactory
        End Get
    End Property

    Public Event ActionStarted As EventHandler(Of MessageEventArgs)
    Public Event LogMessage As EventHandler(Of MessageEventArgs)
    Public Event ErrorMessage As EventHandler(Of MessageEventArgs)
    Public Event ActionFinished As EventHandler

    Protected Sub OnActionStarted(ByVal message As String)
        RaiseEvent ActionStarted(Me, New MessageEventArgs(message))
    End Sub

    Protected Sub OnLogMessage(ByVal message As String)
        RaiseEvent LogMessage(Me, New MessageEventArgs(message))
    End Sub

    Protected Sub OnActionFinished()
        RaiseEvent ActionFinished(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' True after Abort was called during the current import.
    ''' </summary>
    Public ReadOnly Property Aborted() As Boolean
        Get
            Return myAborted
        End Get
    End Property

    Public Sub Abort()
        myAborted = True
    End Sub

    ''' <summary>
    ''' Runs the import. AfterImport runs even when DoImport fails; the failure is passed on.
    ''' </summary>
    Public Sub ImportData()
        myAborted = False
        BeforeImport()
        Try
            DoImport()
        Finally
            AfterImport()
        End Try
    End Sub

    Protected Overridable Sub BeforeImport()
    End Sub

    Protected MustOverride Sub DoImport()

    Protected Overridable Sub AfterImport()
    End Sub

End Class
