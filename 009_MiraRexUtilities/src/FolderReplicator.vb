Imports System.Globalization

''' <summary>
''' Events report each step, and every event argument derives from CheckEventArgs, so any
''' handler can stop the run by setting Abort. Counters accumulate across runs until
''' ResetCounters is called.
''' </summary>
Public Class FolderReplicator
    ' -----------------------------------------------------------------------------
    ' Klasse, die Abgleichen zwischen Verzeichnissen durchfuehrt.
    ' -----------------------------------------------------------------------------


    Private Class FileSystemInfoComparer
        Implements IComparer
        Public Function Compare(ByVal vx As System.Object, ByVal vy As System.Object) As Integer Implements System.Collections.IComparer.Compare
            ' Sort and BinarySearch must both use this comparison, or the search results are
            ' meaningless. Only Name is compared, so a FileInfo can be searched for in a
            ' FileInfo array without matching full paths. The invariant culture keeps the
            ' order the same on every machine. Any argument that is not a FileSystemInfo
            ' raises InvalidCastException.
            Return New CaseInsensitiveComparer(CultureInfo.InvariantCulture).Compare(DirectCast(vx, System.IO.FileSystemInfo).Name, DirectCast(vy, System.IO.FileSystemInfo).Name)
        End Function

    End Class

    Private mySimulateOnly As Boolean
    Private myIsAborted As Boolean
    Private myRaiseCheckEvents As Boolean

    Private myFoldersCreated As Integer
    Private myFoldersReplicated As Integer
    Private myFoldersDeleted As Integer

    Private myFilesCopied As Integer
    Private myFilesDeleted As Integer

    Private myErrors As Integer

    Private myLogStream As System.IO.TextWriter

    Private myIgnoreTimeStamps As Boolean

    Private myRecursive As Boolean

#Region "Events"

#Region "ReplicationStart"
    Public Event ReplicationStart As EventHandler(Of ReplicationStartEventArgs)
    ''' <summary>
    ''' RaiseEvent calls the handlers synchronously. An Abort set in any handler is therefore
    ''' seen by CheckAbort before the next file or folder is processed. The same holds for every
    ''' On... method below.
    ''' </summary>
    Protected Sub OnReplicationStart(ByVal e As ReplicationStartEventArgs)
        RaiseEvent ReplicationStart(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' ReplicationStart

#Region "FolderReplicating"
    Public Event FolderReplicating As EventHandler(Of FolderReplicatingEventArgs)
    Protected Sub OnFolderReplicating(ByVal e As FolderReplicatingEventArgs)
        RaiseEvent FolderReplicating(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' FolderReplicating

#Region "FileDeleted"
    Public Event FileDeleted As EventHandler(Of ObjectDeletedEventArgs)
    Protected Sub OnFileDeleted(ByVal e As ObjectDeletedEventArgs)
        RaiseEvent FileDeleted(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' FileDeleted

#Region "FolderDeleted"
    Public Event FolderDeleted As EventHandler(Of ObjectDeletedEventArgs)
    Protected Sub OnFolderDeleted(ByVal e As ObjectDeletedEventArgs)
        RaiseEvent FolderDeleted(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' FolderDeleted

#Region "FolderCreated"
    Public Event FolderCreated As EventHandler(Of ObjectReplicatedEventArgs)
    Protected Sub OnFolderCreated(ByVal e As ObjectReplicatedEventArgs)
        RaiseEvent FolderCreated(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' FolderCreated

#Region "FileCopied"
    Public Event FileCopied As EventHandler(Of ObjectReplicatedEventArgs)
    Protected Sub OnFileCopied(ByVal e As ObjectReplicatedEventArgs)
        RaiseEvent FileCopied(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' FileCopied

#Region "FolderReplicated"
    Public Event FolderReplicated As EventHandler(Of FolderReplicatingEventArgs)
    Protected Sub OnFolderReplicated(ByVal e As FolderReplicatingEventArgs)
        RaiseEvent FolderReplicated(Me, e)
        CheckAbort(e)
    End Sub
#End Region 'FolderReplicated

#Region "ReplicationEnd"
    Public Event ReplicationEnd As EventHandler(Of FolderReplicatingEventArgs)
    Protected Sub OnReplicationEnd(ByVal e As FolderReplicatingEventArgs)
        RaiseEvent ReplicationEnd(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' ReplicationEnd

#Region "Aborted"
    Public Event Aborted As EventHandler
    ''' <summary>
    ''' Wirft das Event Abort
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Protected Sub OnAborted(ByVal e As EventArgs)
        ' No CheckAbort runs here. Aborted is raised only from CheckAbort, once per run.
        RaiseEvent Aborted(Me, e)
    End Sub
#End Region ' Aborted

#Region "Check"
    Public Event Check As EventHandler
    ''' <summary>
    ''' Wirft das Event Check.
    ''' Dieses Event entsteht, um eine Unterbrechung zuzulassen.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Protected Sub OnCheck(ByVal e As CheckEventArgs)
        RaiseEvent Check(Me, e)
        CheckAbort(e)
    End Sub
#End Region ' Check

#End Region ' Events

#Region " Event Args"

#Region "Abort"
    Private Sub CheckAbort(ByVal e As CheckEventArgs)
        ' myIsAborted latches. Once set, it stays True until the next Replicate, so Aborted is
        ' raised at most once per run however many handlers set Abort.
        If e.Abort And Not myIsAborted Then
            myIsAborted = True
            OnAborted(EventArgs.Empty)
        End If
    End Sub

    Private Sub TestCheckEvent()
        ' Check events are raised only when RaiseCheckEvents is True. They fire after each
        ' listing step and for each unchanged file, kept file or folder, and existing
        ' subfolder, so the caller can abort between steps that raise no other event.
        If myRaiseCheckEvents Then
            Dim localCheckArgs As New CheckEventArgs()
            OnCheck(localCheckArgs)
            CheckAbort(localCheckArgs)
            ' This is logged only when a handler of this particular Check event asked to
            ' abort.
            If localCheckArgs.Abort Then Log("AbortRequested")
        End If
    End Sub
#End Region 'Abort

#Region "Check"
    ''' <summary>
    ''' Die Klasse CheckEventArgs dient zum Uebermitteln der Antwort
    ''' auf ein Check-Event.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Class CheckEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' This starts False. A handler sets it to True to request an abort, and it is read
        ''' right after the event returns.
        ''' </summary>
        Private myAbort As Boolean

        Public Sub New()
        End Sub

        Public Property Abort() As Boolean
            Get
                Return myAbort
            End Get
            Set(ByVal value As Boolean)
                myAbort = value
            End Set
        End Property
    End Class
#End Region ' Check

#Region "ReplicationStartEventArgs"
    ''' <summary>
    ''' Die Klasse ReplicationStartEventArgs dient zum Uebermitteln der
    ''' des Startereignisses an externe Klassen.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Class ReplicationStartEventArgs
        Inherits FolderReplicatingEventArgs

        Private myRecursive As Boolean

        Public Sub New(ByVal sourceFolderName As String, ByVal targetFolderName As String, ByVal recursive As Boolean)
            MyBase.New(sourceFolderName, targetFolderName)
            myRecursive = recursive
        End Sub

        Public ReadOnly Property Recursive() As Boolean
            Get
                Return myRecursive
            End Get
        End Property
    End Class
#End Region ' ReplicationStartEventArgs

#Region "FolderReplicatingEventArgs"

    ''' <summary>
    ''' Die Klasse FolderReplicatingEventArgs dient zum Uebermitteln der
    ''' Verzeichnisnamen an ein Event, welches ein Verzeichnisabgleichereignis
    ''' meldet.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Class FolderReplicatingEventArgs
        Inherits CheckEventArgs

        Private mySourceFolderName As String
        Private myTargetFolderName As String

        Public Sub New(ByVal sourceFolderName As String, ByVal targetFolderName As String)
            ' An empty name also raises ArgumentNullException, not ArgumentException.
            If sourceFolderName Is Nothing OrElse sourceFolderName.Length = 0 Then
                Throw New ArgumentNullException("sourceFolderName")
            End If
            If targetFolderName Is Nothing OrElse targetFolderName.Length = 0 Then
                Throw New ArgumentNullException("targetFolderName")
            End If
            mySourceFolderName = sourceFolderName
            myTargetFolderName = targetFolderName
        End Sub

        Public ReadOnly Property SourceFolderName() As String
            Get
                Return mySourceFolderName
            End Get
        End Property

        Public ReadOnly Property TargetFolderName() As String
            Get
                Return myTargetFolderName
            End Get
        End Property
    End Class

#End Region

#Region "ObjectDeletedEventArgs"
    ''' <summary>
    ''' Die Klasse ObjectDeletedEventArgs dient zum Uebermitteln des Namens 
    ''' eines geloeschten Objektes per Event nach aussen
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Class ObjectDeletedEventArgs
        Inherits CheckEventArgs

        Private myTargetObjectName As String
        Private mySimulated As Boolean
        Private myException As System.IO.IOException

        Private Sub ComplementNew(ByVal targetObjectName As String, ByVal simulated As Boolean)
            ' An empty name also raises ArgumentNullException here.
            If targetObjectName Is Nothing OrElse targetObjectName.Length = 0 Then
                Throw New ArgumentNullException("targetObjectName")
            End If
            myTargetObjectName = targetObjectName
            mySimulated = simulated
        End Sub

        Public Sub New(ByVal targetObjectName As String, ByVal simulated As Boolean)
            ComplementNew(targetObjectName, simulated)
        End Sub

        ''' <summary>
        ''' Simulated is always False for this form. A Nothing exception leaves HasException
        ''' False.
        ''' </summary>
        Public Sub New(ByVal targetObjectName As String, ByVal exception As System.IO.IOException)
            ComplementNew(targetObjectName, False)
            myException = exception
        End Sub

        ''' <summary>
        ''' Ermittelt den Namen des geloeschten Objektes.
        ''' </summary>
        ''' <value>
        ''' Der Name des zu loeschenden/geloeschten Objektes.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        ''' <history>
        ''' </history>
        Public ReadOnly Property TargetObjectName() As String
            Get
                Return myTargetObjectName
            End Get
        End Property

        ''' <summary>
        ''' Ermittelt den Status der Absichtsflagge.
        ''' </summary>
        ''' <value>Wahr, falls so gemeint.</value>
        ''' <remarks>
        ''' </remarks>
        ''' <history>
        ''' </history>
        Public ReadOnly Property Simulated() As Boolean
            Get
                Return mySimulated
            End Get
        End Property

        ''' <summary>
        ''' Ermittelt den Status des Ausnahmeflags.
        ''' </summary>
        ''' <value>
        ''' Wahr, falls eine Ausnahme eintrat.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        ''' <history>
        ''' </history>
        Public ReadOnly Property HasException() As Boolean
            Get
                Return (Not (myException Is Nothing))
            End Get
        End Property

        ''' <summary>
        ''' Stellt die aufgetretene Ausnahme bereit.
        ''' </summary>
        ''' <value>
        ''' Das Ausnahmeobjekt.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        ''' <history>
        ''' </history>
        Public ReadOnly Property Exception() As System.IO.IOException
            Get
                Return myException
            End Get
        End Property
    End Class
#End Region ' ObjectDeletedEventArgs

#Region "ObjectReplicatedEventArgs"
    ''' <summary>
    ''' Die Klasse ObjectReplicatedEventArgs dient zum Uebermitteln des Namens
    ''' eines kopierten Objektes per Event nach aussen
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Class ObjectReplicatedEventArgs
        Inherits ObjectDeletedEventArgs

        Private mySourceObjectName As String

        Private Sub ComplementNew(ByVal sourceObjectName As String)
            ' An empty source name also raises ArgumentNullException.
            If sourceObjectName Is Nothing OrElse sourceObjectName.Length = 0 Then
                Throw New ArgumentNullException("sourceObjectName")
            End If
            mySourceObjectName = sourceObjectName
        End Sub

        Public Sub New(ByVal sourceObjectName As String, ByVal targetObjectName As String, ByVal simulated As Boolean)
            ' The base constructor checks the target name first, so when both names are empty
            ' the exception names targetObjectName.
            MyBase.New(targetObjectName, simulated)
            ComplementNew(sourceObjectName)
        End Sub

        Public Sub New(ByVal sourceObjectName As String, ByVal targetObjectName As String, ByVal exception As System.IO.IOException)
            MyBase.New(targetObjectName, exception)
            ComplementNew(sourceObjectName)
        End Sub

        ''' <summary>
        ''' Ermittelt den Namen des kopierten Objektes.
        ''' </summary>
        ''' <value>
        ''' Der Name des zu kopierenden/kopierten Objektes.
        ''' </value>
        ''' <remarks>
        ''' </remarks>
        ''' <history>
        ''' </history>
        Public ReadOnly Property SourceObjectName() As String
            Get
                Return mySourceObjectName
            End Get
        End Property
    End Class
#End Region ' ObjectReplicatedEventArgs

#End Region ' EventArgs

#Region " Log"

    Private Sub Log(ByVal itemName As String, ByVal itemValue As String)

        If Not myLogStream Is Nothing Then
            With myLogStream
                .Write(Date.Today)
                .Write(Chr(9))          ' Tabulator
                .Write(Now.TimeOfDay.ToString())
                .Write(Chr(9))          ' Tabulator
                .Write(itemName)
                ' itemValue must not be Nothing. The single-argument overload passes
                ' String.Empty, which leaves out the value column.
                If itemValue.Length > 0 Then
                    .Write(Chr(9))      ' Tabulator
                    ' Line breaks and tabs are replaced so that each entry stays on one line
                    ' of tab-separated fields: date, time, name and value.
                    .Write(itemValue.Replace(Chr(13), " "c) _
                        .Replace(Chr(10), " "c) _
                        .Replace(Chr(9), " "c))
                End If
                .WriteLine()
            End With
        End If
    End Sub

    Private Sub Log(ByVal itemName As String)
        Log(itemName, String.Empty)
    End Sub

    Private Sub Log(ByVal itemName As String, ByVal files() As System.IO.FileSystemInfo)
        Dim i As Integer

        If Not myLogStream Is Nothing Then
            ' The count is written first, then each name with its zero-based index. Nothing is
            ' written and the array is not read when no log stream is set.
            Log(itemName, files.Length.ToString(Globalization.CultureInfo.CurrentCulture))
            For i = 0 To files.Length - 1
                Log(i.ToString(Globalization.CultureInfo.CurrentCulture), files(i).Name)
            Next
        End If
    End Sub

#End Region ' Log

#Region "ReplicateFolder"
    '''<overloads>
    ''' <summary>
    ''' Replizieren eines Ordners
    ''' </summary>
    ''' <param name="sourceFolder">
    ''' Das Verzeichnis, welches die Vorlage darstellt.
    ''' </param>
    ''' <param name="targetFolder">
    ''' Das Verzeichnis, welches die Kopie darstellt.
    ''' </param>
    ''' </overloads>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Private Sub ReplicateFolder(ByVal sourceFolder As System.IO.DirectoryInfo, ByVal targetFolder As System.IO.DirectoryInfo)
        Dim localTargetFolder As String
        Dim localSourceFiles() As System.IO.FileInfo = Nothing
        Dim localSourceFolders() As System.IO.DirectoryInfo = Nothing
        Dim localTargetFiles() As System.IO.FileInfo
        Dim localTargetFolders() As System.IO.DirectoryInfo
        Dim localSourceFile As System.IO.FileInfo
        Dim localTargetFile As System.IO.FileInfo
        Dim localSourceFolder As System.IO.DirectoryInfo
        Dim localTargetFolder_ As System.IO.DirectoryInfo
        Dim localShouldCopy As Boolean


        ' A call made after an abort does nothing and raises no events.
        If (Not myIsAborted) Then
            OnFolderReplicating(New FolderReplicatingEventArgs(sourceFolder.FullName, targetFolder.FullName))
            Log("ReplicateFolderStart", sourceFolder.FullName)
            Log("TargetFolder", targetFolder.FullName)

            ' Dateien und Unterordner dieses Verzeichnisses vergleichen

            If (Not myIsAborted) Then
                localSourceFiles = sourceFolder.GetFiles()
                Log("UnsortedSourceFiles", localSourceFiles)
                TestCheckEvent()
            End If

            ' After an abort, localSourceFiles and localSourceFolders may stay Nothing. Every
            ' later step that reads them is guarded by the same check, so they are never
            ' sorted or searched in that state.
            If (Not myIsAborted) Then
                ' Sortieren, um schnelles binaeres Suchen zu ermoeglichen
                System.Array.Sort(localSourceFiles, New FileSystemInfoComparer())
                Log("SortedSourceFiles", localSourceFiles)
                TestCheckEvent()
            End If

            If (Not myIsAborted) Then
                localSourceFolders = sourceFolder.GetDirectories()
                Log("UnsortedSourceSubFolders", localSourceFolders)
                TestCheckEvent()
            End If

            If (Not myIsAborted) Then
                ' Sortieren, um schnelles binaeres Suchen zu ermoeglichen
                System.Array.Sort(localSourceFolders, New FileSystemInfoComparer())
                Log("SortedSourceSubFolders", localSourceFolders)
                TestCheckEvent()
            End If

            ' Dateien kopieren
            If (Not myIsAborted) Then
                Log("CopyFilesStart")
                ' Files are processed in the sorted order, so copies proceed by name without
                ' regard to case.
                For Each localSourceFile In localSourceFiles
                    localTargetFolder = System.IO.Path.Combine(targetFolder.FullName, localSourceFile.Name)

                    ' File.Exists returns False when a folder of that name exists, so such an
                    ' entry is treated as a missing file.
                    If System.IO.File.Exists(localTargetFolder) Then
                        localTargetFile = New System.IO.FileInfo(localTargetFolder)
                        ' Pruefung in Art and Reihenfolge derart, dass Vergleichsende
                        ' ausgeloest wird, sobald ein Abweichung festgestellt wurde.
                        localShouldCopy = (Not (localSourceFile.Length = localTargetFile.Length))
                        ' The timestamp is read only when the lengths are equal and timestamps
                        ' are not ignored. Example: both files are 1024 bytes and their write
                        ' times differ, so the file is copied. With IgnoreTimestamps set, the
                        ' same pair is skipped even if the contents differ.
                        If Not (localShouldCopy Or myIgnoreTimeStamps) Then
                            localShouldCopy = localSourceFile.LastWriteTime <> localTargetFile.LastWriteTime
                        End If
                        If localShouldCopy Then
                            Log("TargetFileDifferent", localTargetFile.FullName)
                        Else
                            Log("TargetFileIdentical", localTargetFile.FullName)
                        End If
                    Else
                        localShouldCopy = True
                        Log("TargetFileMissing", localTargetFolder)
                    End If ' does the target file exist?

                    If (localShouldCopy) Then
                        Try
                            'Das Kopieren eines Objektes enthaelt die 3 Statements:
                            'Kopieren, Zaehler aktualisieren, Ereignis ausloesen, wobei das
                            'Ereignis in allen 3 Faellen (kopiert, Ausnahme, simuliert) immer
                            'ausgeloest wird, weil in dieser Klasse alle Ereignisse
                            'am Schnittstellenobjekt (Kopieren, Loeschen, ...) hier im Source-Code
                            'auch direkt ausgewiesen werden (aufgrund der Transparenz der Zustaende).
                            If (Not mySimulateOnly) Then
                                ' It is important to show the user the progress of the copy operation.
                                ' we therefore have to copy one file after the other.
                                ' Overwriting is allowed, as this class determines too much to overwrite
                                ' only those files which are out of date.
                                localSourceFile.CopyTo(localTargetFolder, True)
                            End If
                            ' The counter and the event also run in a simulation, flagged as
                            ' Simulated, so a simulated run reports what a real run would
                            ' copy.
                            myFilesCopied += 1
                            OnFileCopied(New ObjectReplicatedEventArgs(localSourceFile.FullName, localTargetFolder, mySimulateOnly))
                        Catch ex As System.IO.IOException
                            myErrors += 1
                            OnFileCopied(New ObjectReplicatedEventArgs(localSourceFile.FullName, localTargetFolder, ex))
                            Log("CopyError", ex.Message)
                        Catch ex As UnauthorizedAccessException
                            myErrors += 1
                            OnFileCopied(New ObjectReplicatedEventArgs(localSourceFile.FullName, localTargetFolder, New System.IO.IOException(ex.Message, ex)))
                            Log("CopyError", ex.Message)
                        End Try
                    Else
                        TestCheckEvent()
                    End If

                    ' Abort is checked after every item. The remaining items of this folder
                    ' and all later steps in it are skipped.
                    If (myIsAborted) Then
                        Exit For
                    End If
                Next
                Log("CopyFilesEnd")
            End If

            ' nicht mehr benoetigte Dateien loeschen, nur wenn Ziel existiert 
            If ((Not myIsAborted) AndAlso targetFolder.Exists) Then
                Log("DeleteFilesStart")
                localTargetFiles = targetFolder.GetFiles()
                For Each localTargetFile In localTargetFiles
                    ' The search is only valid because localSourceFiles was sorted with this
                    ' same comparer above. A negative result means no source file has this
                    ' name, ignoring case. So "A.TXT" in the target matches "a.txt" in the
                    ' source and is kept, not deleted.
                    If System.Array.BinarySearch(localSourceFiles, localTargetFile, New FileSystemInfoComparer()) < 0 Then
                        'Eine Datei wird nur dann geloescht, wenn das Ziel existiert 
                        'und wenn die Datei in der Quelle fehlt.
                        'Nur dann soll die Datei geloescht werden.
                        'Da das Ereignis nach aussen bei jedem zu loeschenden Objekt
                        'anzustossen ist, wird das Ereignis immer ausgeloest.
                        Log("DeleteFile", localTargetFile.FullName)
                        Try
                            'Das Loeschen eines Objektes enthaelt die 3 Statements:
                            'Loeschen, Zaehler aktualisieren, Ereignis ausloesen, wobei das
                            'Ereignis in allen 3 Faellen (geloescht, simuliert, Ausnahme)
                            'immer ausgeloest wird, weil in dieser Klasse alle Ereignisse
                            'am Schnittstellenobjekt (Kopieren, Loeschen, ...) hier im Source-Code
                            'auch direkt ausgewiesen werden (aufgrund der Transparenz der Zustaende).
                            If (Not mySimulateOnly) Then
                                localTargetFile.Delete()
                            End If
                            myFilesDeleted += 1
                            OnFileDeleted(New ObjectDeletedEventArgs(localTargetFile.FullName, mySimulateOnly))
                        Catch ex As System.IO.IOException
                            myErrors += 1
                            OnFileDeleted(New ObjectDeletedEventArgs(localTargetFile.FullName, ex))
                            Log("DeleteFileError", ex.Message)
                        Catch ex As UnauthorizedAccessException
                            myErrors += 1
                            OnFileDeleted(New ObjectDeletedEventArgs(localTargetFile.FullName, New System.IO.IOException(ex.Message, ex)))
                            Log("DeleteFileError", ex.Message)
                        End Try
                    Else
                        TestCheckEvent()
                    End If

                    If (myIsAborted) Then
                        Exit For
                    End If
                Next
                Log("DeleteFilesEnd")
            End If

            ' Unterordner
            If (Not myIsAborted) AndAlso myRecursive Then
                Log("ReplicateSubFoldersStart", sourceFolder.FullName)
                For Each localSourceFolder In sourceFolder.GetDirectories()
                    ' make sure subfolder exists in target
                    localTargetFolder = System.IO.Path.Combine(targetFolder.FullName, localSourceFolder.Name)

                    ' An existing subfolder is neither counted nor recreated. Its contents are
                    ' merged during the recursion.
                    If System.IO.Directory.Exists(localTargetFolder) Then
                        Log("TargetFolderExists")
                        TestCheckEvent()
                    Else
                        Log("TargetFolderCreate")
                        Try
                            'Das Anlegen eines Objektes enthaelt die 3 Statements:
                            'Loeschen, Zaehler aktualisieren, Ereignis ausloesen, wobei das
                            'Ereignis in allen 3 Faellen (geloescht, simuliert, Ausnahme)
                            'immer ausgeloest wird, weil in dieser Klasse alle Ereignisse
                            'am Schnittstellenobjekt (Kopieren, Loeschen, ...) hier im Source-Code
                            'auch direkt ausgewiesen werden (aufgrund der Transparenz der Zustaende).
                            If (Not mySimulateOnly) Then
                                System.IO.Directory.CreateDirectory(localTargetFolder)
                            End If
                            ' This counter grows in simulation too, even though no folder is
                            ' created.
                            myFoldersCreated += 1
                            OnFolderCreated(New ObjectReplicatedEventArgs(localSourceFolder.FullName, localTargetFolder, mySimulateOnly))
                        Catch ex As System.IO.IOException
                            myErrors += 1
                            OnFolderCreated(New ObjectReplicatedEventArgs(localSourceFolder.FullName, localTargetFolder, ex))
                            Log("CreateFolderError", ex.Message)
                        End Try
                    End If

                    If (myIsAborted) Then
                        Exit For
                    End If

                    ' recurse
                    ReplicateFolder(localSourceFolder, _
                        New System.IO.DirectoryInfo(localTargetFolder))
                    ' This counts every subfolder visited at any depth, never the root, and it
                    ' also counts a subfolder whose processing stopped on an abort. Example: a
                    ' root with two subfolders, one of which holds a third, gives 3.
                    myFoldersReplicated += 1
                    If (myIsAborted) Then Exit For
                Next

                Log("ReplicateSubFoldersEnd", sourceFolder.FullName)
            End If

            ' nicht mehr benoetigte Unterordner loeschen, nur wenn Ziel existiert 
            If ((Not myIsAborted) AndAlso targetFolder.Exists) Then
                Log("DeleteFoldersStart")
                localTargetFolders = targetFolder.GetDirectories()
                For Each localTargetFolder_ In localTargetFolders
                    ' As with files, this relies on localSourceFolders being sorted with the
                    ' same comparer. A target folder is deleted only when no source subfolder
                    ' carries its name, ignoring case.
                    If System.Array.BinarySearch(localSourceFolders, localTargetFolder_, _
                        New FileSystemInfoComparer()) < 0 Then
                        'Ein Ordner wird nur dann geloescht, wenn das Ziel existiert 
                        'und wenn der Ordner in der Quelle fehlt.
                        'Da das Ereignis nach aussen bei jedem zu loeschenden Objekt
                        'anzustossen ist, wird das Ereignis immer ausgeloest.
                        Log("DeleteFolder", localTargetFolder_.FullName)
                        Try
                            'Das Loeschen eines Objektes enthaelt die 3 Statements:
                            'Loeschen, Zaehler aktualisieren, Ereignis ausloesen, wobei das
                            'Ereignis in allen 3 Faellen (geloescht, simuliert, Ausnahme)
                            'immer ausgeloest wird, weil in dieser Klasse alle Ereignisse
                            'am Schnittstellenobjekt (Kopieren, Loeschen, ...) hier im Source-Code
                            'auch direkt ausgewiesen werden (aufgrund der Transparenz der Zustaende).
                            If (Not mySimulateOnly) Then
                                ' Delete() without arguments removes only an empty folder. A
                                ' folder that still has content raises IOException, which is
                                ' counted in Errors and reported through FolderDeleted with
                                ' the exception.
                                localTargetFolder_.Delete()
                            End If
                            myFoldersDeleted += 1
                            OnFolderDeleted(New ObjectDeletedEventArgs(localTargetFolder_.FullName, mySimulateOnly))
                        Catch ex As System.IO.IOException
                            myErrors += 1
                            OnFolderDeleted(New ObjectDeletedEventArgs(localTargetFolder_.FullName, ex))
                            Log("DeleteFolderError", ex.Message)
                        End Try
                    Else
                        TestCheckEvent()
                    End If

                    If (myIsAborted) Then
                        Exit For
                    End If
                Next
                Log("DeleteFoldersEnd")
            End If

            ' This is raised even when an abort cut the steps above short. Every folder that
            ' got FolderReplicating therefore also gets FolderReplicated.
            OnFolderReplicated(New FolderReplicatingEventArgs(sourceFolder.FullName, targetFolder.FullName))
            Log("ReplicateFolderEnd", sourceFolder.FullName)
        End If
    End Sub
#End Region ' ReplicateFolder

#Region "ResetCounters"

    ''' <summary>
    ''' Setzt alle Zaehler auf Null zurueck.
    ''' Dies ist zweckmaessig, falls das Programm in einer lang laufenden 
    ''' Schleife steht und eine neue Replikation beginnt.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Sub ResetCounters()
        ' IsAborted is not touched here. Only Replicate resets it.
        myFoldersCreated = 0
        myFoldersReplicated = 0
        myFoldersDeleted = 0
        myFilesCopied = 0
        myFilesDeleted = 0
        myErrors = 0
    End Sub

#End Region 'ResetCounters

#Region "Replicate"
    '''<overloads>
    ''' <summary>
    ''' Replizieren eines Ordners
    ''' </summary>
    ''' <param name="sourceFolderName">
    ''' Verzeichnisname: Der Namen des Verzeichnisses, welches die Vorlage darstellt.
    ''' </param>
    ''' <param name="targetFolderName">
    ''' Verzeichnisname: Der Namen des Verzeichnisses, welches die Kopie darstellt.
    ''' </param>
    ''' <param name="recursive">
    ''' Wahrheitsflagge: Wahr, falls gewuenscht wird,
    ''' dass es sich um einen rekursiven Abgleich handelt.
    ''' </param>
    ''' </overloads>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Sub Replicate( _
        ByVal sourceFolderName As String, _
        ByVal targetFolderName As String, _
        ByVal recursive As Boolean)
        Dim localSourceFolder As System.IO.DirectoryInfo
        Dim localTargetFolder As System.IO.DirectoryInfo

        ' The DirectoryInfo constructor throws for a Nothing or empty name before any event is
        ' raised or anything is logged.
        localSourceFolder = New System.IO.DirectoryInfo(sourceFolderName)
        localTargetFolder = New System.IO.DirectoryInfo(targetFolderName)

        ' Only the abort state and the recursion flag are set here. The counters keep adding
        ' up across runs until ResetCounters is called.
        myIsAborted = False
        myRecursive = recursive
        OnReplicationStart(New ReplicationStartEventArgs( _
            localSourceFolder.FullName, _
            localTargetFolder.FullName, _
            recursive))

        Log("ReplicationStart")
        Log("SourceFolder", sourceFolderName)
        Log("TargetFolder", targetFolderName)
        Log("Recursive", recursive.ToString())
        Log("SimulateOnly", SimulateOnly.ToString())

        If (Not myIsAborted) AndAlso (Not mySimulateOnly) AndAlso Not System.IO.Directory.Exists(localTargetFolder.FullName) Then
            ' A target that cannot be created is counted and logged; the copies into it then
            ' fail one by one and are reported through FileCopied.
            Try
                System.IO.Directory.CreateDirectory(localTargetFolder.FullName)
            Catch ex As Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                myErrors += 1
                Log("CreateFolderError", ex.Message)
            End Try
        End If

        ReplicateFolder(localSourceFolder, localTargetFolder)

        ' ReplicationEnd is raised even after an abort, including one requested in the
        ' ReplicationStart handler. A handler can test IsAborted to tell the cases apart.
        OnReplicationEnd(New FolderReplicatingEventArgs( _
            localSourceFolder.FullName, _
            localTargetFolder.FullName))

        Log("ReplicationEnd")
    End Sub
#End Region ' Replicate

#Region " Properties"

#Region "SimulateOnly"
    ''' <summary>
    ''' Ermittelt den Status der Absichtsflagge.
    ''' </summary>
    ''' <value>Wahr, falls so gemeint.</value>
    ''' <remarks>
    ''' Diese Eigenschaft muss gesetzt werden, bevor der Abgleich durchgefuehrt 
    ''' werden soll
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Property SimulateOnly() As Boolean
        Get
            Return mySimulateOnly
        End Get
        Set(ByVal value As Boolean)
            ' The field is read at each operation. A change made from an event handler
            ' therefore applies from the next file or folder on.
            mySimulateOnly = value
        End Set
    End Property
#End Region ' SimulateOnly

#Region "IgnoreTimeStamps"
    ''' <summary>
    ''' Ermittelt den Zeitmarkenignorierbefehl.
    ''' </summary>
    ''' <value>Wahr, falls Zeitmarken nicht verglichen werden sollen.</value>
    ''' <remarks>
    ''' Diese Eigenschaft muss gesetzt werden, bevor der Abgleich durchgefuehrt 
    ''' werden soll
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Property IgnoreTimestamps() As Boolean
        Get
            Return myIgnoreTimeStamps
        End Get
        Set(ByVal value As Boolean)
            ' With True, files of equal length are never copied, whatever their write times.
            myIgnoreTimeStamps = value
        End Set
    End Property
#End Region ' IgnoreTimeStamps

#Region "IsAborted"
    ''' <summary>
    ''' Abgleichsabbruchflagge.
    ''' </summary>
    ''' <value>
    ''' Wahr, falls ein Abbruch erfolgt ist.
    ''' </value>
    ''' <remarks>
    ''' Der Abbruch wird gemeldet, nachdem ein Abgleichsereignis stattgefunden hat.
    ''' Ein Abbruch kann hervorgerufen werden, wenn in einem der ... Event handler
    ''' die ... Flagge in ... auf wahr gesetzt wird.
    ''' Bevor ein Abgleich unternommen wird, ist dieser Ruecksetzstatus erst einmal
    ''' auf Falsch gestellt.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public ReadOnly Property IsAborted() As Boolean
        Get
            ' This stays True after an aborted run until the next Replicate starts.
            Return myIsAborted
        End Get
    End Property
#End Region ' IsAborted

#Region "RaiseCheckEvents"
    ''' <summary>
    ''' Eigenschaft, die festlegt, ob auf Checkereignisse gewartet wird.
    ''' </summary>
    ''' <value>Wahr/falsch.</value>
    ''' <remarks>
    ''' Checkereignisse sind die haeufigsten Ereignisse, welche die Klasse 
    ''' ausloesen kann.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Property RaiseCheckEvents() As Boolean
        Get
            Return myRaiseCheckEvents
        End Get
        Set(ByVal value As Boolean)
            myRaiseCheckEvents = value
        End Set
    End Property
#End Region ' RaiseCheckEvents

#Region "Counter Properties"
    ''' <summary>
    ''' Ordnerzaehlereigenschaft: Die Zahl der erstellten Ordner.
    ''' </summary>
    ''' <value>Ganze Zahl.</value>
    ''' <remarks>
    ''' Dieses Attribut kann zur Bestimmung einer Fortschrittsanzeige verwendet werden.
    ''' Wenn das Attribut der Work Done Eigenschaft einer Gleitkomma-Fortschrittsanzeige 
    ''' hinzugefuegt wird, ist die Fortschrittsanzeige ebenfalls ein anzeigende Eigenschaft.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public ReadOnly Property FoldersCreated() As Integer
        Get
            Return myFoldersCreated
        End Get
    End Property


    ''' <summary>
    ''' Ordnerzaehlereigenschaft: Die Zahl der replizierten Ordner.
    ''' </summary>
    ''' <value>Ganze Zahl.</value>
    ''' <remarks>
    ''' Dieses Attribut kann zur Bestimmung einer Fortschrittsanzeige verwendet werden.
    ''' Wenn das Attribut der Work Done Eigenschaft einer Gleitkomma-Fortschrittsanzeige 
    ''' hinzugefuegt wird, ist die Fortschrittsanzeige ebenfalls ein anzeigende Eigenschaft.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public ReadOnly Property FoldersReplicated() As Integer
        Get
            Return myFoldersReplicated
        End Get
    End Property


    ''' <summary>
    ''' Ordnerzaehlereigenschaft: Die Zahl der geloeschten Ordner.
    ''' </summary>
    ''' <value>Ganze Zahl.</value>
    ''' <remarks>
    ''' Dieses Attribut kann zur Bestimmung einer Fortschrittsanzeige verwendet werden.
    ''' Wenn das Attribut der Work Done Eigenschaft einer Gleitkomma-Fortschrittsanzeige 
    ''' hinzugefuegt wird, ist die Fortschrittsanzeige ebenfalls ein anzeigende Eigenschaft.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public ReadOnly Property FoldersDeleted() As Integer
        Get
            Return myFoldersDeleted
        End Get
    End Property

    ''' <summary>
    ''' Ordnerzaehlereigenschaft: Die Zahl der kopierten Dateien.
    ''' </summary>
    ''' <value>Ganze Zahl.</value>
    ''' <remarks>
    ''' Dieses Attribut kann zur Bestimmung einer Fortschrittsanzeige verwendet werden.
    ''' Wenn das Attribut der Work Done Eigenschaft einer Gleitkomma-Fortschrittsanzeige 
    ''' hinzugefuegt wird, ist die Fortschrittsanzeige ebenfalls ein anzeigende Eigenschaft.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public ReadOnly Property FilesCopied() As Integer
        Get
            Return myFilesCopied
        End Get
    End Property


    ''' <summary>
    ''' Ordnerzaehlereigenschaft: Die Zahl der geloeschten Dateien.
    ''' </summary>
    ''' <value>Ganze Zahl.</value>
    ''' <remarks>
    ''' Dieses Attribut kann zur Bestimmung einer Fortschrittsanzeige verwendet werden.
    ''' Wenn das Attribut der Work Done Eigenschaft einer Gleitkomma-Fortschrittsanzeige 
    ''' hinzugefuegt wird, ist die Fortschrittsanzeige ebenfalls ein anzeigende Eigenschaft.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public ReadOnly Property FilesDeleted() As Integer
        Get
            Return myFilesDeleted
        End Get
    End Property

    ''' <summary>
    ''' Ordnerzaehlereigenschaft: Die Zahl der Ausnahmen.
    ''' </summary>
    ''' <value>Ganze Zahl.</value>
    ''' <remarks>
    ''' Dieses Attribut kann zur Bestimmung einer Fortschrittsanzeige verwendet werden.
    ''' Wenn das Attribut der Work Done Eigenschaft einer Gleitkomma-Fortschrittsanzeige 
    ''' hinzugefuegt wird, ist die Fortschrittsanzeige ebenfalls ein anzeigende Eigenschaft.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public ReadOnly Property Errors() As Integer
        Get
            Return myErrors
        End Get
    End Property
#End Region ' Counter Properties

#Region "LogStream"
    ''' <summary>
    ''' Ermittelt die Logdatenstromeigenschaft.
    ''' </summary>
    ''' <value>
    ''' Texteigenschaftsstromschliessereigenschaft vom Typ <see cref="System.IO.TextWriter"/>
    ''' </value>
    ''' <remarks>
    ''' Es ist am besten, diese Eigenschaft vor dem Abgleich zu setzen,
    ''' um den synchronen logischen Zustand des Logdatenstroms gegenueber 
    ''' dem Objektzustand aufrecht zu erhalten.
    ''' </remarks>
    ''' <history>
    ''' </history>
    Public Property LogStream() As System.IO.TextWriter
        Get
            Return myLogStream
        End Get
        Set(ByVal value As System.IO.TextWriter)
            ' Nothing disables logging. The writer is used as given and is never flushed or
            ' closed here, so the caller keeps ownership.
            myLogStream = value
        End Set
    End Property
#End Region ' LogStream

#End Region ' Properties

End Class
