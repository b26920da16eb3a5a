' Shows a modal progress dialog that runs an update actor on a background worker and hands its
' outcome back to the caller. Showing the form starts the worker. The actor's progress events are
' forwarded to the UI thread to drive the progress bar, and the user's cancel choice travels back
' to the actor in the same event arguments. The form cannot close until the worker completes; the
' shared entry method then rethrows any captured exception or returns the success flag.
Imports System.ComponentModel
Imports MiraRex.Utilities.Types
Imports MiraRex.WinForms

Friend Class VersionUpdateProgressDialog

    Private WithEvents myActor As IVersionUpdateActor

    Private Sub New()
        InitializeComponent()
    End Sub

    Private Sub CCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CCancel.Click

        ' After the user confirms cancellation, further clicks do nothing. The actor only sees the
        ' flag at its next progress event.
        If Not myAborted Then
            Dim r As MsgBoxResult = MessageBox.Show(Me, "Soll die Aktualisierung abgebrochen werden?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            myAborted = r = MsgBoxResult.Yes
        End If

    End Sub

    Private Sub VersionUpdateProgressDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' Blocks every close attempt, including the window's close box, until the worker has
        ' completed, so the result fields are set before ShowDialog returns.
        e.Cancel = Not myCanClose

    End Sub

#Region "Properties"

    ''' <summary>Gibt an, ob der Benutzer die Aktualisierung abgebrochen hat.</summary>
    Public ReadOnly Property Aborted As Boolean
        Get
            Return myAborted
        End Get
    End Property

#End Region

#Region "Öffentliche Methoden"

    ''' <summary>Zeigt die Aktualisierungsinformationen und führt die angegebene Aktion aus.</summary>
    ''' <param name="owningWindow">Das Owner-Fenster für den modalen Dialog</param>
    ''' <param name="title">Der Dialogtitel</param>
    ''' <param name="actor">Der Akteur, der die Aktualisierung durchführt</param>
    ''' <returns>True, wenn der Vorgang vom Benutzer nicht abgebrochen wurde.</returns>
    Public Shared Function ShowDialogAndPerformAction(owningWindow As IWin32Window, title As String, actor As IVersionUpdateActor) As Boolean
        If String.IsNullOrEmpty(title) Then Throw New ArgumentNullException("title")
        If actor Is Nothing Then Throw New ArgumentNullException("actor")

        Using dialog As New VersionUpdateProgressDialog()
            dialog.Text = title
            dialog.myActor = actor

            dialog.ShowDialog(owningWindow)

            ' An exception from the actor is rethrown here on the caller's thread. Otherwise the
            ' result is True only when the actor succeeded and no cancellation was confirmed.
            If dialog.myResultException IsNot Nothing Then Throw dialog.myResultException Else Return dialog.mySuccessful
        End Using
    End Function

#End Region

#Region "Private Stuff"

    Private myAborted As Boolean
    Private myCanClose As Boolean

    Private mySuccessful As Boolean
    Private myResultException As Exception

    Private Sub myActor_Progress(sender As Object, e As IVersionUpdateActor.ProgressEventArgs) Handles myActor.Progress

        CtlBackgroundWorker.ReportProgress(0, e)
        ' Runs on the worker thread; the cancel request reaches the actor through the arguments it
        ' raised.
        e.AbortRequested = myAborted

    End Sub

    Private Sub CtlBackgroundWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles CtlBackgroundWorker.DoWork

        Try
            ' For example, if the actor returns True but the user confirmed cancel, the result is
            ' False.
            If (myActor.PerformUpdate()) Then e.Result = Not Aborted Else e.Result = False
        Catch ex As Exception
            e.Result = ex
        End Try

    End Sub

    Private Sub CtlBackgroundWorker_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles CtlBackgroundWorker.ProgressChanged

        ' UserState carries the actor's own arguments passed to ReportProgress; the percentage is
        ' unused.
        Dim args As IVersionUpdateActor.ProgressEventArgs = e.UserState

        ' An empty message keeps the previous text shown.
        If args.Message.Length > 0 Then
            CTimeEstimatingProgressBar.Text = args.Message
        End If
        CTimeEstimatingProgressBar.TotalWorkItems = args.TotalItems
        CTimeEstimatingProgressBar.FinishedWorkItems = args.FinishedItems

    End Sub

    Private Sub CtlBackgroundWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles CtlBackgroundWorker.RunWorkerCompleted

        CTimeEstimatingProgressBar.Finish()
        myCanClose = True
        ' e.Result holds either a Boolean or an exception. True.Equals gives False for an
        ' exception, and TryCast gives Nothing for a Boolean.
        mySuccessful = True.Equals(e.Result)
        myResultException = TryCast(e.Result, Exception)
        Close()

    End Sub

    Private Sub VersionUpdateProgressDialog_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        ' Hiding the form also raises this event but starts nothing.
        If Visible Then
            CtlBackgroundWorker.RunWorkerAsync()
        End If

    End Sub

#End Region

End Class
