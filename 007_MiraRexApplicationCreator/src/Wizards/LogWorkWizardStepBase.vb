' Runs a wizard step's long work on a BackgroundWorker and turns its progress and log output into
' events on the thread that started the worker. EnterStep creates a new worker and starts it.
' DoWork runs the derived DoWorkInBackgroundThread, which reports through the FromBackgroundThread
' methods; each one packs a BackgroundLogInfo into ReportProgress, and ProgressChanged raises the
' matching event. When the work ends, RunWorkerCompleted stores the result, raises
' AllActionsFinished, reopens navigation and calls PostProcessResult, and only then does IsBusy
' turn false. AllowAbort and WaitForWorkerToFinish rely on that IsBusy rule to block until
' everything, post-processing included, is done.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Namespace Wizards

    ''' <summary>
    ''' Derived steps supply only the work. The base turns navigation off in InitializeStep and
    ''' turns it back on only from the completed handler, so the step cannot be left while the
    ''' worker runs.
    ''' </summary>
    Public MustInherit Class LogWorkWizardStepBase
        Inherits WizardStepBase

        ''' <summary>
        ''' Paired with ActionFinished, it brackets a group of messages, as
        ''' LogFieldValuePairWizardStepFieldValues does when given a caption.
        ''' </summary>
        Public Event ActionStarted As EventHandler(Of MessageEventArgs)
        Protected Sub OnActionStarted(ByVal e As MessageEventArgs)
            ' The raisers that take arguments reject null, so listeners can always read e.Message
            ' or e.PercentComplete.
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent ActionStarted(Me, e)
        End Sub

        Public Event ActionFinished As EventHandler
        Protected Sub OnActionFinished()
            RaiseEvent ActionFinished(Me, EventArgs.Empty)
        End Sub

        Public Event Message As EventHandler(Of MessageEventArgs)
        Protected Sub OnMessage(ByVal e As MessageEventArgs)
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent Message(Me, e)
        End Sub

        Public Event StatusMessage As EventHandler(Of MessageEventArgs)
        Protected Sub OnStatusMessage(ByVal e As MessageEventArgs)
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent StatusMessage(Me, e)
        End Sub

        Public Event Progress As EventHandler(Of ProgressEventArgs)
        Protected Sub OnProgress(ByVal e As ProgressEventArgs)
            If e Is Nothing Then Throw New ArgumentNullException("e")
            RaiseEvent Progress(Me, e)
        End Sub

        ''' <summary>
        ''' Only LogAllActionsFinished calls this, from the completed handler, before the navigation
        ''' flags change and before PostProcessResult adds its closing message.
        ''' </summary>
        Public Event AllActionsFinished As EventHandler
        Private Sub OnAllActionsFinished()
            RaiseEvent AllActionsFinished(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Raised on each 100 ms poll while WaitForWorkerToFinish blocks.
        ''' </summary>
        Public Event Waiting As EventHandler
        Protected Sub OnWaiting()
            RaiseEvent Waiting(Me, EventArgs.Empty)
        End Sub

        Public Event IsAbortRequestedChanged As EventHandler
        Protected Sub OnIsAbortRequestedChanged()
            RaiseEvent IsAbortRequestedChanged(Me, EventArgs.Empty)
        End Sub

        Public Event GetLog As EventHandler(Of GetLogEventArgs)
        Protected Sub OnGetLog(ByVal e As GetLogEventArgs)
            RaiseEvent GetLog(Me, e)
        End Sub

        ''' <summary>
        ''' One estimator per step, created with the instance. DoWork calls Start on it before the
        ''' derived work runs, so elapsed and remaining times count from the start of the work.
        ''' </summary>
        Public ReadOnly Property RemainingTimeEstimater() As New RemainingTimeEstimater

        ''' <summary>
        ''' Works only after EnterStep, because before that myWorker is Nothing. The percentage 0 is
        ''' ignored on the receiving side because UserState is set. A null message throws in the
        ''' BackgroundLogInfo constructor on the background thread, and DoWork turns that into a
        ''' failed result.
        ''' </summary>
        Public Sub LogActionStartedFromBackgroundThread(ByVal message As String)
            myWorker.ReportProgress(0, New BackgroundLogInfo(BackgroundLogInfo.InfoType.ActionStarted, message))
        End Sub
        ''' <summary>
        ''' String.Format runs on the background thread, so a mismatched format fails there, before
        ''' anything is queued.
        ''' </summary>
        Public Sub LogActionStartedFromBackgroundThread(ByVal format As String, ByVal ParamArray values() As Object)
            LogActionStartedFromBackgroundThread(String.Format(format, values))
        End Sub

        ''' <summary>
        ''' The parameterless BackgroundLogInfo constructor is the only way to build an
        ''' ActionFinished entry.
        ''' </summary>
        Public Sub LogActionFinishedFromBackgroundThread()
            myWorker.ReportProgress(0, New BackgroundLogInfo)
        End Sub

        Public Sub LogMessageFromBackgroundThread(ByVal message As String)
            ' Null or empty messages are dropped silently, unlike the other entry kinds, which
            ' reject null.
            If Not String.IsNullOrEmpty(message) Then myWorker.ReportProgress(0, New BackgroundLogInfo(BackgroundLogInfo.InfoType.LogMessage, message))
        End Sub
        Public Sub LogMessageFromBackgroundThread(ByVal format As String, ByVal ParamArray values() As Object)
            LogMessageFromBackgroundThread(String.Format(format, values))
        End Sub

        ''' <summary>
        ''' Writes each field of the given step as "FriendlyName = formatted value", formatting
        ''' through the transaction. A non-empty caption wraps the lines in an
        ''' ActionStarted/ActionFinished pair; an empty caption logs them ungrouped. Because each
        ''' line contains " = ", none is ever dropped as empty.
        ''' </summary>
        Public Sub LogFieldValuePairWizardStepFieldValues(ByVal transaction As IDbTransaction, ByVal caption As String, ByVal wizardStep As FieldValuePairWizardStep)
            If wizardStep Is Nothing Then Throw New ArgumentNullException("wizardStep")

            If Not String.IsNullOrEmpty(caption) Then LogActionStartedFromBackgroundThread(caption)
            For Each i As FieldValuePair In wizardStep.Data
                LogMessageFromBackgroundThread("{0} = {1}", i.Field.FriendlyName, i.Field.FormatValue(transaction, i.Value))
            Next i
            If Not String.IsNullOrEmpty(caption) Then LogActionFinishedFromBackgroundThread()
        End Sub

        Public Sub DisplayStatusMessageFromBackgroundThread(ByVal message As String)
            myWorker.ReportProgress(0, New BackgroundLogInfo(BackgroundLogInfo.InfoType.DisplayStatus, message))
        End Sub
        Public Sub DisplayStatusMessageFromBackgroundThread(ByVal format As String, ByVal ParamArray values() As Object)
            DisplayStatusMessageFromBackgroundThread(String.Format(format, values))
        End Sub

        Public Sub DisplayEstimatedTimesFromBackgroundThread(ByVal finishedItems As Integer, ByVal totalItems As Integer, ByVal showElapsedTime As Boolean, ByVal showRemainingTime As Boolean, ByVal showFinishTime As Boolean)
            ' The estimator's text goes out as a status message, not as a log line.
            DisplayStatusMessageFromBackgroundThread(RemainingTimeEstimater.GetCompleteText(finishedItems, totalItems, showElapsedTime, showRemainingTime, showFinishTime))
        End Sub
        Public Sub DisplayEstimatedTimesFromBackgroundThread(ByVal finishedItems As Long, ByVal totalItems As Long, ByVal showElapsedTime As Boolean, ByVal showRemainingTime As Boolean, ByVal showFinishTime As Boolean)
            DisplayStatusMessageFromBackgroundThread(RemainingTimeEstimater.GetCompleteText(finishedItems, totalItems, showElapsedTime, showRemainingTime, showFinishTime))
        End Sub

        ''' <summary>
        ''' Sends the percentage without a UserState, and ProgressChanged treats a null UserState as
        ''' a progress update. Clamping keeps the value within 0 to 100: for example -5 is sent as 0
        ''' and 130 as 100.
        ''' </summary>
        Public Sub DisplayProgressFromBackgroundThread(ByVal percentComplete As Integer)
            If percentComplete < 0 Then
                percentComplete = 0
            ElseIf percentComplete > 100 Then
                percentComplete = 100
            End If
            myWorker.ReportProgress(percentComplete)
        End Sub
        Public Sub DisplayProgressFromBackgroundThread(ByVal finishedItems As Integer, ByVal totalItems As Integer)
            ' The ratio is scaled and floored, so a ratio of 0.375 becomes 37. A value of 100 is
            ' reached only at a ratio of 1 or more.
            DisplayProgressFromBackgroundThread(CInt(Math.Floor(RemainingTimeEstimater.GetCompletionRatio(finishedItems, totalItems) * 100)))
        End Sub
        Public Sub DisplayProgressFromBackgroundThread(ByVal finishedItems As Long, ByVal totalItems As Long)
            DisplayProgressFromBackgroundThread(CInt(Math.Floor(RemainingTimeEstimater.GetCompletionRatio(finishedItems, totalItems) * 100)))
        End Sub

        ''' <summary>
        ''' Queues two separate entries: the percentage first, then the time text.
        ''' </summary>
        Public Sub DisplayProgressAndEstimatedTimesFromBackgroundThread(ByVal finishedItems As Integer, ByVal totalItems As Integer, ByVal showElapsedTime As Boolean, ByVal showRemainingTime As Boolean, ByVal showFinishTime As Boolean)
            DisplayProgressFromBackgroundThread(finishedItems, totalItems)
            DisplayEstimatedTimesFromBackgroundThread(finishedItems, totalItems, showElapsedTime, showRemainingTime, showFinishTime)
        End Sub
        Public Sub DisplayProgressAndEstimatedTimesFromBackgroundThread(ByVal finishedItems As Long, ByVal totalItems As Long, ByVal showElapsedTime As Boolean, ByVal showRemainingTime As Boolean, ByVal showFinishTime As Boolean)
            DisplayProgressFromBackgroundThread(finishedItems, totalItems)
            DisplayEstimatedTimesFromBackgroundThread(finishedItems, totalItems, showElapsedTime, showRemainingTime, showFinishTime)
        End Sub

        ''' <summary>
        ''' Carries one text. Null is rejected, but an empty string is allowed.
        ''' </summary>
        Public Class MessageEventArgs
            Inherits EventArgs

            Private myMessage As String
            Public Sub New(ByVal message As String)
                If message Is Nothing Then Throw New ArgumentNullException("message")
                myMessage = message
            End Sub
            Public ReadOnly Property Message As String
                Get
                    Return myMessage
                End Get
            End Property
        End Class

        Public Class ProgressEventArgs
            Inherits EventArgs

            Private myPercentComplete As Integer
            ''' <summary>
            ''' Clamps the same way as DisplayProgressFromBackgroundThread, so listeners see a value
            ''' from 0 to 100 even if a raiser passes one out of range.
            ''' </summary>
            Public Sub New(ByVal percentComplete As Integer)
                If percentComplete < 0 Then
                    percentComplete = 0
                ElseIf percentComplete > 100 Then
                    percentComplete = 100
                End If
                myPercentComplete = percentComplete
            End Sub
            Public ReadOnly Property PercentComplete As Integer
                Get
                    Return myPercentComplete
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Handlers add lines to LogText. The collection starts empty, so with no handlers
        ''' GetLogText returns an empty collection.
        ''' </summary>
        Public Class GetLogEventArgs
            Inherits EventArgs

            Private myLogText As Collection(Of String)
            Public Sub New()
                myLogText = New Collection(Of String)
            End Sub
            Public ReadOnly Property LogText As Collection(Of String)
                Get
                    Return myLogText
                End Get
            End Property
        End Class

        ''' <summary>
        ''' Passed as the UserState of ReportProgress. Info selects which event ProgressChanged
        ''' raises, and Text becomes that event's message.
        ''' </summary>
        Private Class BackgroundLogInfo
            Private myInfo As InfoType
            Private myText As String
            Public Sub New(ByVal info As InfoType, ByVal text As String)
                ' ActionFinished has no text and comes only from the parameterless constructor.
                ' The other kinds require non-null text.
                If info = InfoType.ActionFinished Then
                    Throw New ArgumentException("This info cannot have text.", "info")
                ElseIf text Is Nothing Then
                    Throw New ArgumentNullException("text")
                Else
                    myInfo = info
                    myText = text
                End If
            End Sub
            Public Sub New()
                myInfo = InfoType.ActionFinished
                myText = String.Empty
            End Sub
            Public ReadOnly Property Info As InfoType
                Get
                    Return myInfo
                End Get
            End Property
            Public ReadOnly Property Text As String
                Get
                    Return myText
                End Get
            End Property
            Friend Enum InfoType
                ActionStarted
                LogMessage
                DisplayStatus
                ActionFinished
            End Enum
        End Class

        'Work from a Worker Thread From a Form
        'http://www.codeproject.com/Articles/2987/Work-from-a-Worker-Thread-From-a-Form

        Private myResult As LogWorkWizardStepResult
        ''' <summary>
        ''' Set by AllowAbort once the user agrees. It is exposed through IsAbortRequested; the
        ''' worker itself is not cancelled here.
        ''' </summary>
        Private myIsAbortRequested As Boolean
        ''' <summary>
        ''' Cleared by EnterStep and set after PostProcessResult. It keeps IsBusy true in the gap
        ''' between the worker stopping and post-processing finishing.
        ''' </summary>
        Private myWasPostProcessResultCalled As Boolean

        ''' <summary>
        ''' WithEvents hooks the handlers below to whichever worker EnterStep assigns.
        ''' </summary>
        Private WithEvents myWorker As BackgroundWorker

        Protected Sub New(ByVal name As String, ByVal isPreviewOnly As Boolean)
            MyBase.New(name)
            _IsPreviewOnly = isPreviewOnly
        End Sub

        Private ReadOnly _IsPreviewOnly As Boolean
        Public ReadOnly Property IsPreviewOnly As Boolean
            Get
                Return _IsPreviewOnly
            End Get
        End Property

        ''' <summary>
        ''' All navigation stays off until the completed handler decides what to allow.
        ''' </summary>
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            CanGoBack = False
            CanGoForward = False
            CanFinish = False
            CanAbort = False
        End Sub

        ''' <summary>
        ''' Runs on the worker thread and reports only through the FromBackgroundThread methods.
        ''' Returning Nothing counts as a plain failure, and a thrown exception becomes a failure
        ''' that carries it.
        ''' </summary>
        Protected MustOverride Function DoWorkInBackgroundThread() As LogWorkWizardStepResult

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
        Private Sub myWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles myWorker.DoWork
            'This happens in the background thread
            Try
                RemainingTimeEstimater.Start()
                e.Result = DoWorkInBackgroundThread()
                ' A null result becomes a failure without an exception, so the completed handler
                ' always gets a value.
                If e.Result Is Nothing Then e.Result = New LogWorkWizardStepResult(False)
            Catch ex As Exception
                ' Catching everything here keeps the worker from ending with an error, so the
                ' failure arrives as a normal result in e.Result.
                Logging.Log(ex)
                e.Result = New LogWorkWizardStepResult(ex)
            End Try
        End Sub

        ''' <summary>
        ''' A null UserState means a plain percentage from DisplayProgressFromBackgroundThread.
        ''' </summary>
        Private Sub myWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles myWorker.ProgressChanged
            'This happens in the UI Application Thread
            If e.UserState Is Nothing Then
                OnProgress(New ProgressEventArgs(e.ProgressPercentage))
            Else
                ' Any non-null UserState is a BackgroundLogInfo, because only this class can call
                ' ReportProgress on the private worker.
                Dim info As BackgroundLogInfo = CType(e.UserState, BackgroundLogInfo)
                Select Case info.Info
                    Case BackgroundLogInfo.InfoType.ActionStarted
                        OnActionStarted(New MessageEventArgs(info.Text))
                    Case BackgroundLogInfo.InfoType.LogMessage
                        OnMessage(New MessageEventArgs(info.Text))
                    Case BackgroundLogInfo.InfoType.DisplayStatus
                        OnStatusMessage(New MessageEventArgs(info.Text))
                    Case BackgroundLogInfo.InfoType.ActionFinished
                        OnActionFinished()
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Adds the closing message. On success the text depends on IsPreviewOnly; on failure it
        ''' includes the exception message when there is one. Overrides run after Result and the
        ''' navigation flags are already set.
        ''' </summary>
        Protected Overridable Sub PostProcessResult()
            If Result.Succeeded Then
                If IsPreviewOnly Then
                    OnMessage(New MessageEventArgs("Die Vorschau wurde erfolgreich abgeschlossen. Wählen Sie 'Weiter', um die Aktion tatsächlich durchzuführen."))
                Else
                    OnMessage(New MessageEventArgs("Die Operation wurde erfolgreich abgeschlossen. Wählen Sie 'Fertigstellen', um den Assistenten zu beenden."))
                End If
            ElseIf Result.Exception Is Nothing Then
                OnMessage(New MessageEventArgs("Die Operation ist fehlgeschlagen."))
            Else
                OnMessage(New MessageEventArgs("Die Operation ist fehlgeschlagen: " & Result.Exception.Message))
            End If
        End Sub

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
        Private Sub myWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles myWorker.RunWorkerCompleted
            Try
                ' Reading e.Result throws if the worker ended with an error, so the read sits in a
                ' Try and any such exception becomes the failure result.
                myResult = CType(e.Result, LogWorkWizardStepResult)
                If myResult Is Nothing Then myResult = New LogWorkWizardStepResult(False)
            Catch ex As Exception
                myResult = New LogWorkWizardStepResult(ex)
            End Try

            LogAllActionsFinished()

            ' Preview run: back is always allowed, forward only on success, and abort always. Real
            ' run: finish only on success, abort only on failure, and back stays off.
            If IsPreviewOnly Then
                CanGoBack = True
                CanGoForward = myResult.Succeeded
                ' Abbrechen ist immer erlaubt, wenn etwas schief gegangen ist, um den Aufbau
                ' in jedem Falle abzubrechen
                CanAbort = True
            Else
                CanFinish = myResult.Succeeded
                CanAbort = Not myResult.Succeeded
            End If

            ' The Finally sets the flag even if an override throws, so IsBusy still turns false
            ' and waiting callers are released.
            Try
                PostProcessResult()
            Finally
                myWasPostProcessResultCalled = True
            End Try
        End Sub

        ''' <summary>
        ''' Nothing until the first run completes.
        ''' </summary>
        Public ReadOnly Property Result As LogWorkWizardStepResult
            Get
                Return myResult
            End Get
        End Property

        Public ReadOnly Property IsBusy As Boolean
            Get
                ' False before EnterStep, because no worker exists yet; after that, true until
                ' post-processing has run.
                Return myWorker IsNot Nothing AndAlso (myWorker.IsBusy OrElse Not myWasPostProcessResultCalled)
            End Get
        End Property

        Public Sub WaitForWorkerToFinish()
            ' Polls on the calling thread and returns only once RunWorkerCompleted has finished
            ' PostProcessResult.
            While IsBusy
                Threading.Thread.Sleep(100)
                OnWaiting()
            End While
        End Sub

        ''' <summary>
        ''' An empty text means an abort during the work goes ahead without asking the user.
        ''' </summary>
        Public Overridable Function GetAbortQueryMessage() As String
            Return String.Empty
        End Function

        Public ReadOnly Property IsAbortRequested As Boolean
            Get
                Return myIsAbortRequested
            End Get
        End Property

        ''' <summary>
        ''' Returns False once an abort has been requested, so a second request is refused. While
        ''' busy, it asks QueryWarningMessage unless the query text is empty. If the user agrees, it
        ''' records the request, turns abort off, raises IsAbortRequestedChanged and blocks until
        ''' the worker and post-processing have finished before allowing the abort. When idle, it
        ''' allows the abort at once.
        ''' </summary>
        Public Overrides Function AllowAbort() As Boolean
            ' Wenn ich bereits abgebrochen bin:
            If myIsAbortRequested Then Return False

            ' Wenn ich immer noch arbeite:
            If IsBusy Then
                Dim s As String = GetAbortQueryMessage()
                If String.IsNullOrEmpty(s) OrElse QueryWarningMessage(s) Then
                    myIsAbortRequested = True
                    CanAbort = False
                    OnIsAbortRequestedChanged()
                    WaitForWorkerToFinish()
                    Return True

                Else
                    Return False
                End If

            Else

                Return True
            End If
        End Function

        ''' <summary>
        ''' Gathers the log from listeners synchronously and returns whatever the handlers put into
        ''' the collection.
        ''' </summary>
        Public Function GetLogText() As Collection(Of String)
            Dim GetLogEventArgs As New GetLogEventArgs()
            OnGetLog(GetLogEventArgs)
            Return GetLogEventArgs.LogText
        End Function

        Private Sub LogAllActionsFinished()
            OnAllActionsFinished()
        End Sub

        Public Overrides Sub EnterStep()
            MyBase.EnterStep()
            myWasPostProcessResultCalled = False
            ' A new worker on each entry, so entering the step again runs the work again. Together
            ' with the flag reset above, this keeps IsBusy true from this point on.
            myWorker = New BackgroundWorker
            ' Required because every logging method goes through ReportProgress, which throws when
            ' progress reporting is off.
            myWorker.WorkerReportsProgress = True
            myWorker.RunWorkerAsync(Me)
        End Sub

    End Class

End Namespace
