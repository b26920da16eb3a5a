Public Class TempFileManager
    Implements IDisposable

    Public Shared ReadOnly Property Instance() As TempFileManager
        Get
            Return _Instance
        End Get
    End Property
    ''' <summary>
    ''' Created once for the type; all callers share this one list.
    ''' </summary>
    Private Shared _Instance As New TempFileManager

    Private myTempFileFullNames As New System.Collections.Generic.List(Of String)

    Public Sub RegisterTempFile(ByVal fullFileName As String)
        ' Duplicates are kept. The second entry finds the file already gone and is simply removed.
        If String.IsNullOrEmpty(fullFileName) Then Throw New ArgumentNullException("fullFileName")
        SyncLock myTempFileFullNames
            myTempFileFullNames.Add(fullFileName)
        End SyncLock
    End Sub

    Public Sub TryDeleteRegisteredTempFiles()
        SyncLock myTempFileFullNames
            Dim x As Integer = 0
            ' The index moves only on failure, because RemoveAt shifts the next entry into slot x.
            ' Entries whose deletion throws stay registered for a later call, and a missing file
            ' is dropped without error.
            Do While x < myTempFileFullNames.Count
                Dim file As String = myTempFileFullNames.Item(x)
                Try
                    If System.IO.File.Exists(file) = True Then System.IO.File.Delete(file)
                    myTempFileFullNames.RemoveAt(x)
                Catch ex As Exception
                    x += 1
                End Try
            Loop

        End SyncLock
    End Sub

    ' IDisposable
    Private disposedValue As Boolean = False        ' Dient zur Erkennung
    '      überflüssicher Aufrufe.

    '  Der Code unten wurde geändert, um korrikt mit dem Dispose-Muster zu arbeiten.
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                TryDeleteRegisteredTempFiles()
            End If
        End If
        ' Set even when disposing is False, so later calls skip the cleanup.
        Me.disposedValue = True
    End Sub

    '  Dieser Code wurde vom Visual Basic-Designer hinzugefügt, um das Dispose-Muster korrikt zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Führen Sie keinen Bereinigungscode in dieser Prozedur aus.
        Dispose(True)
    End Sub

End Class
