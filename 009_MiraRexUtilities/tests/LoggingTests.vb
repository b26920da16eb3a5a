Imports MiraRex.Utilities
Imports MiraRex.Utilities.MessageLogging
Imports Xunit

Public Class LoggingTests

  ''' <summary>
  ''' Keeps each exception it is handed, in order, so the test can compare the list with what was
  ''' logged.
  ''' </summary>
  Private Class RecordingTarget
    Implements ILoggingTarget
    Public ReadOnly Logged As New List(Of Exception)
    Public Sub Log(ByVal ex As Exception) Implements ILoggingTarget.Log
      Logged.Add(ex)
    End Sub
  End Class

  ''' <summary>
  ''' Throws on every call, to show that one broken target does not stop the targets after it.
  ''' </summary>
  Private Class FailingTarget
    Implements ILoggingTarget
    Public Sub Log(ByVal ex As Exception) Implements ILoggingTarget.Log
      Throw New InvalidOperationException("target broken")
    End Sub
  End Class

  ''' <summary>
  ''' A bare subclass, so the test exercises only what EventLoggerBase itself provides.
  ''' </summary>
  Private Class EventLogger
    Inherits EventLoggerBase
  End Class

  <Fact>
  Public Sub LogReachesEveryTargetEvenAfterAFailingOne()
    Dim recorder As New RecordingTarget
    Dim failing As New FailingTarget
    ' The failing target goes in first, so the recorder is reached only if Log carries on past the
    ' exception. LoggingTargets is reached through the type and outlives this test, so the Finally
    ' block takes both targets out again.
    Logging.LoggingTargets.Add(failing)
    Logging.LoggingTargets.Add(recorder)
    Try
      Dim problem As New ApplicationException("problem")
      Logging.Log(problem)
      Assert.Equal({problem}, recorder.Logged)
    Finally
      Logging.LoggingTargets.Remove(failing)
      Logging.LoggingTargets.Remove(recorder)
    End Try
  End Sub

  <Fact>
  Public Sub EventLoggerRaisesItsEventsThroughTheInterface()
    Dim logger As IEventLogger = New EventLogger
    Dim seen As New List(Of String)
    AddHandler logger.ActionStarted, Sub(sender, e) seen.Add("start " & e.Message)
    AddHandler logger.Message, Sub(sender, e) seen.Add("message " & e.Message)
    AddHandler logger.ErrorOccurred, Sub(sender, e) seen.Add("error " & e.Exception.Message)
    AddHandler logger.ActionFinished, Sub(sender, e) seen.Add("finished")
    logger.LogActionStarted("import")
    ' The "{0}" is passed on unformatted, as the expected "message row {0}" shows.
    logger.LogMessage("row {0}")
    logger.LogError(New InvalidOperationException("bad row"))
    logger.LogActionFinished()
    Assert.Equal({"start import", "message row {0}", "error bad row", "finished"}, seen)
    ' A Nothing message is expected to be refused with ArgumentNullException.
    Assert.Throws(Of ArgumentNullException)(Sub() logger.LogMessage(Nothing))
  End Sub

End Class
