' STAND-IN: replaces the Exception Management Application Block (not served by any registry).
' Only the member that 009 (DebugHelp.vb, EventLogLoggingTarget) calls: Publish(exception).
' The block writes a published exception with its details to the Windows event log; this
' stand-in writes the same details to the trace listeners (System.Diagnostics.Trace).

Imports System.Text

''' <summary>
''' Publishes exceptions: writes each one, with its inner exceptions, to the trace listeners.
''' </summary>
Public NotInheritable Class ExceptionManager

    Private Sub New()
    End Sub

    Public Shared Sub Publish(ByVal exception As Exception)
        If exception Is Nothing Then Throw New ArgumentNullException("exception")
        Dim text As New StringBuilder
        Dim current As Exception = exception
        Dim level As Integer = 1
        While current IsNot Nothing
            text.AppendFormat("{0}) Exception: {1}: {2}", level, current.GetType().FullName, current.Message).AppendLine()
            If current.StackTrace IsNot Nothing Then text.AppendLine(current.StackTrace)
            current = current.InnerException
            level += 1
        End While
        Trace.TraceError(text.ToString())
    End Sub

End Class
