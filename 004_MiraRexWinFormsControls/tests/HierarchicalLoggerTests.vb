Imports Xunit

Public Class HierarchicalLoggerTests

    <Fact>
    Public Sub NestsMessagesUnderTheRunningActions()
        Dim logger As New HierarchicalLogger
        Using f = Host(logger)
            ' Copying an empty log leaves an empty clipboard.
            logger.CopyLogToClipboard()
            Assert.False(Clipboard.ContainsText())
            logger.ActionStarted("Import")
            ' The CRLF inside this message is expected as two spaces ("file  one"), so a
            ' multi-line message stays a single log entry.
            logger.LogMessage("file" & vbCrLf & "one")
            logger.ActionStarted("Check")
            logger.LogMessage("ok")
            ' AllActionsFinished closes both running actions at once, so "done" is expected with
            ' no tab.
            logger.AllActionsFinished()
            logger.LogMessage("done")

            Dim log As New List(Of String)
            logger.RetrieveLog(log)
            ' Each running action adds one tab to the entries logged under it, and action names
            ' gain "...". For example, "ok" under Import and Check gets two tabs.
            Assert.Equal({"Import...", vbTab & "file  one", vbTab & "Check...", vbTab & vbTab & "ok", "done"}, log.ToArray())
        End Using
    End Sub

End Class
