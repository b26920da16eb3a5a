' STAND-IN for one member of Visual Basic's run-time library: GetObject(, progId), which attaches to a
' running host program. Mono's Interaction.GetObject refuses an empty path (error 429) before it looks at
' the ProgId, and there is no COM here. This module sits in namespace MiraRex, so the parts' calls find it
' before the imported Microsoft.VisualBasic.Interaction. The "running" program of a ProgId is one instance,
' made by CreateObject the first time it is asked for; a path goes on to Interaction.GetObject.

Namespace Global.MiraRex

  Public Module RunningObjects

    Private ReadOnly myRunningObjects As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
      If Not String.IsNullOrEmpty(PathName) OrElse String.IsNullOrEmpty([Class]) Then Return Interaction.GetObject(PathName, [Class])
      SyncLock myRunningObjects
        Dim running As Object = Nothing
        If Not myRunningObjects.TryGetValue([Class], running) Then
          running = CreateObject([Class])
          myRunningObjects([Class]) = running
        End If
        Return running
      End SyncLock
    End Function

  End Module

End Namespace
