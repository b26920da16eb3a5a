' Runs the row merge on a background thread, either as a simulation or for real, and logs the rows
' it touched in each table. A preview MergeStep asks for confirmation on commit, and every
' MergeStep leads to a real MergeStep, so the user sees the simulated counts before the actual
' merge. Events from the merger drive the live status line and pass an abort request on to the
' merger.
Namespace RowMergerWizardSteps
Public Class MergeStep
    Inherits Wizards.LogWorkWizardStepBase

    Public Sub New(ByVal isPreviewOnly As Boolean)
        ' The first argument names the step: "Simulation" for a preview and "Work" otherwise. The
        ' flag comes back as IsPreviewOnly.
        MyBase.New(If(isPreviewOnly, "Simulation", "Work"), isPreviewOnly)
    End Sub

    Public Overrides Sub InitializeStep()
        MyBase.InitializeStep()
        If IsPreviewOnly Then
            FriendlyName = "Simulation läuft"
            Description = "Bitte warten Sie, bis die Simulation abgeschlossen ist. Wählen Sie dann 'Weiter', wenn Sie die Zusammenführung tatsächlich durchführen möchten."
        Else
            FriendlyName = "Zusammenführung läuft"
            Description = "Bitte warten Sie, bis die Zusammenführung abgeschlossen ist."
        End If
        ' The user may interrupt either variant; the request reaches the merger through
        ' ShowStatus.
        CanAbort = True
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that RowMoved and RowDeleted reach the handlers below; each
    ''' background run creates a new merger.
    ''' </summary>
    Private WithEvents myRowMerger As RowMerger

    Protected Overrides Function DoWorkInBackgroundThread() As Wizards.LogWorkWizardStepResult
        Dim intro = Parent.GetFirstStep(Of IntroStep)

        LogActionStartedFromBackgroundThread(If(IsPreviewOnly, "Probe-Zusammenführung läuft", "Zusammenführung läuft"))
        LogMessageFromBackgroundThread("Datei: " & intro.Table.FriendlyName)
        LogMessageFromBackgroundThread("Quell-Datensatz: " & intro.Table.RowDescription(intro.SourcePrimaryKey))
        LogMessageFromBackgroundThread("Ziel-Datensatz: " & intro.Table.RowDescription(intro.TargetPrimaryKey))

        myRowMerger = New RowMerger(intro.Table)

        ' An empty file name means no log file. Otherwise the merger writes to a new StreamWriter,
        ' and the Finally block closes it even when the merge throws.
        If intro.LogFileName.Length > 0 Then
            myRowMerger.LogStream = New IO.StreamWriter(intro.LogFileName)
        End If

        Try
            ' Without a unit-test transaction, the preview flag is passed to the merger. With one,
            ' the overload that takes the transaction and no preview flag is used.
            If UnitTestTransaction Is Nothing Then
                myRowMerger.MergeRows(intro.SourcePrimaryKey, intro.TargetPrimaryKey, IsPreviewOnly)
            Else
                myRowMerger.MergeRows(UnitTestTransaction, intro.SourcePrimaryKey, intro.TargetPrimaryKey)
            End If
        Finally
            If myRowMerger.LogStream IsNot Nothing Then
                myRowMerger.LogStream.Close()
            End If
        End Try

        ' Opens a nested log action for the per-table counts. The first finish below closes it,
        ' the totals are logged, and the second finish closes the action opened at the start.
        LogActionStartedFromBackgroundThread("Bearbeitete Datensätze je Datei")
        For Each touchedTable As Table In myRowMerger.GetTouchedTables
            LogMessageFromBackgroundThread("{0:N0} Datensätze umgebucht, {1:N0} gelöscht in {2}",
                                           New Object() _
                                               {
                                                   myRowMerger.MovedRows(touchedTable),
                                                   myRowMerger.DeletedRows(touchedTable),
                                                   touchedTable.FriendlyName
                                               })
        Next
        LogActionFinishedFromBackgroundThread()
        LogMessageFromBackgroundThread("{0:N0} Datensätze umgebucht, {1:N0} gelöscht insgesamt",
                                       New Object() {myRowMerger.TotalMovedRows, myRowMerger.TotalDeletedRows})
        LogActionFinishedFromBackgroundThread()

        Return New Wizards.LogWorkWizardStepResult(True)
    End Function

    ''' <summary>
    ''' If the base commit succeeds, a preview step still needs the user to accept the intro step's
    ''' confirmation warning, while a real step goes on at once.
    ''' </summary>
    Public Overrides Function CommitStep() As Boolean
        If MyBase.CommitStep Then
            If IsPreviewOnly Then
                Return QueryWarningMessage(Parent.GetFirstStep(Of IntroStep).GetConfirmationMessage)
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Both variants lead to a real merge step, which is how a confirmed simulation becomes the
    ''' actual merge.
    ''' </summary>
    Public Overrides Function GetNextStep() As Wizards.WizardStepBase
        Return New MergeStep(False)
    End Function

    Public Overrides Function GetAbortQueryMessage() As String
        Return "Soll die Zusammenführung abgebrochen werden?"
    End Function

    ''' <summary>
    ''' Runs for each moved or deleted row. The IsAborted check stops Abort from being called again
    ''' once the merger reports that it is aborted.
    ''' </summary>
    Private Sub ShowStatus()
        DisplayStatusMessageFromBackgroundThread("{0:N0} Datensätze umgebucht, {1:N0} gelöscht",
                                                 New Object() {myRowMerger.TotalMovedRows, myRowMerger.TotalDeletedRows})

        If IsAbortRequested AndAlso Not myRowMerger.IsAborted Then
            myRowMerger.Abort()
        End If
    End Sub

    Private Sub myRowMerger_RowMoved(ByVal sender As Object,
                               ByVal e As RowMerger.RowTablePairEventArgs) _
            Handles myRowMerger.RowMoved
        ShowStatus()
    End Sub

    Private Sub myRowMerger_RowDeleted(ByVal sender As Object,
                               ByVal e As RowMerger.SingleRowEventArgs) _
            Handles myRowMerger.RowDeleted
        ShowStatus()
    End Sub

End Class
End Namespace
