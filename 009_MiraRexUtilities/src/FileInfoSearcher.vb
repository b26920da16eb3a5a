' Walks a directory tree and collects the files that match a name pattern, a size range and a
' last-write-time range. Search resets the run state, fills in defaults for an empty start folder
' or pattern, converts the size limits to bytes with GetFileSizeInBytes, and then passes a
' FileInfoCollection to the recursive FindFiles. FindFiles raises EnterDirectory before each
' folder and sends every caught exception through CheckException, which raises SearchError and
' lets a handler cancel the search or stop the rethrow. The flags myIsRunning, myIsAborted and
' myReportedException are shared by the whole recursion, and Abort only sets myIsAborted, so the
' walk stops at its next check.
Imports System.ComponentModel
Imports System.IO
Imports MiraRex.Utilities.Collections


Public Class FileInfoSearcher
    Inherits Component

    <DebuggerNonUserCode()> _
    Public Sub New(ByVal container As IContainer)
        ' MyClass.New runs this class's own parameterless constructor first, so
        ' InitializeComponent has run before the component is added to a container; a Nothing
        ' container just skips the Add.
        MyClass.New()

        If Not container Is Nothing Then
            container.Add(Me)
        End If
    End Sub


    <DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        ' This call is required by the Component Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    <DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes sure the base Dispose still runs if disposing the inner components
        ' throws.
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New Container
    End Sub

#Region "Events"

    Public Event StartFolderNameChanged As EventHandler
    Protected Sub OnStartFolderNameChanged()
        RaiseEvent StartFolderNameChanged(Me, EventArgs.Empty)
    End Sub

    Public Event FileNamePatternChanged As EventHandler
    Protected Sub OnFileNamePatternChanged()
        RaiseEvent FileNamePatternChanged(Me, EventArgs.Empty)
    End Sub

    Public Event IncludeSubfoldersChanged As EventHandler
    Protected Sub OnIncludeSubfoldersChanged()
        RaiseEvent IncludeSubfoldersChanged(Me, EventArgs.Empty)
    End Sub

    Public Event MinimumFileSizeChanged As EventHandler
    Protected Sub OnMinimumFileSizeChanged()
        RaiseEvent MinimumFileSizeChanged(Me, EventArgs.Empty)
    End Sub

    Public Event MaximumFileSizeChanged As EventHandler
    Protected Sub OnMaximumFileSizeChanged()
        RaiseEvent MaximumFileSizeChanged(Me, EventArgs.Empty)
    End Sub

    Public Event FileSizeUnitChanged As EventHandler
    Protected Sub OnFileSizeUnitChanged()
        RaiseEvent FileSizeUnitChanged(Me, EventArgs.Empty)
    End Sub

    Public Event MinimumFileLastWriteTimeChanged As EventHandler
    Protected Sub OnMinimumFileLastWriteTimeChanged()
        RaiseEvent MinimumFileLastWriteTimeChanged(Me, EventArgs.Empty)
    End Sub

    Public Event MaximumFileLastWriteTimeChanged As EventHandler
    Protected Sub OnMaximumFileLastWriteTimeChanged()
        RaiseEvent MaximumFileLastWriteTimeChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Passed to EnterDirectory before a folder is scanned; setting Cancel ends the whole search,
    ''' not just this folder, because FindFiles sets myIsAborted and returns.
    ''' </summary>
    Public Class EnterDirectoryEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal directory As DirectoryInfo, ByVal filesSoFar As Integer)
            MyBase.New()

            If directory Is Nothing Then Throw New ArgumentNullException("directory")
            If filesSoFar < 0 Then Throw New ArgumentOutOfRangeException("filesSoFar", "filesSoFar must not be negative.")

            myDirectory = directory
            myFilesSoFar = filesSoFar
        End Sub

        Private myDirectory As DirectoryInfo
        Public ReadOnly Property Directory() As DirectoryInfo
            Get
                Return myDirectory
            End Get
        End Property

        Private myFilesSoFar As Integer
        Public ReadOnly Property FilesSoFar() As Integer
            Get
                Return myFilesSoFar
            End Get
        End Property

    End Class

    Public Event EnterDirectory As EventHandler(Of EnterDirectoryEventArgs)
    Protected Sub OnEnterDirectory(ByVal e As EnterDirectoryEventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent EnterDirectory(Me, e)
    End Sub

    ''' <summary>
    ''' Passed to SearchError for each caught exception; Cancel aborts the search and ThrowException
    ''' decides whether CheckException rethrows, so the two can be combined freely.
    ''' </summary>
    Public Class SearchErrorEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal exception As Exception)
            MyBase.New()

            If exception Is Nothing Then Throw New ArgumentNullException("exception")

            myException = exception
        End Sub

        Private myException As Exception
        Public ReadOnly Property Exception() As Exception
            Get
                Return myException
            End Get
        End Property

        ''' <summary>
        ''' Defaults to True, so an error ends the search unless a handler sets this to False to
        ''' skip the failing folder and go on.
        ''' </summary>
        Private myThrowException As Boolean = True
        Public Property ThrowException() As Boolean
            Get
                Return myThrowException
            End Get
            Set(ByVal value As Boolean)
                myThrowException = value
            End Set
        End Property

    End Class

    Public Event SearchError As EventHandler(Of SearchErrorEventArgs)
    Protected Sub OnSearchError(ByVal e As SearchErrorEventArgs)
        If e Is Nothing Then Throw New ArgumentNullException("e")
        RaiseEvent SearchError(Me, e)
    End Sub


#End Region

#Region "Fields"

    Public Const DefaultFileNamePattern As String = "*"


#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Cancel is recorded before the rethrow, so an abort still holds when a handler asks for both.
    ''' Storing the exception in myReportedException before throwing lets the Catch filters in the
    ''' enclosing FindFiles calls pass it through as it unwinds, so handlers see each error once
    ''' rather than once per recursion level.
    ''' </summary>
    Private Sub CheckException(ByVal ex As Exception)
        Dim e As New SearchErrorEventArgs(ex)
        OnSearchError(e)
        If e.Cancel Then
            myIsAborted = True
        End If
        If e.ThrowException Then
            myReportedException = ex
            Throw ex
        End If
    End Sub

    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Private Sub FindFiles(ByVal result As FileInfoCollection, ByVal startDirectory As DirectoryInfo)
        ' FilesSoFar is the number of files collected before this folder is entered. On Cancel the
        ' folder's files and subfolders are skipped, and the callers' myIsAborted checks stop the
        ' rest of the walk.
        Dim e As New EnterDirectoryEventArgs(startDirectory, result.Count)
        OnEnterDirectory(e)
        If e.Cancel Then
            myIsAborted = True
            Exit Sub
        End If

        Try
            ' A failure to list this folder's files, such as denied access, goes to
            ' CheckException; if the handler does not rethrow, the subfolders are still visited
            ' unless the search was cancelled.
            For Each f As FileInfo In startDirectory.GetFiles(myFileNamePattern)
                ' All four limits are inclusive and the sizes are already in bytes. For example, a
                ' minimum of 1 in a unit with value 1 gives 1024 bytes, so a 1024-byte file passes
                ' and a 1023-byte file does not.
                If (f.Length >= myMinimumFileSizeInBytes) AndAlso (f.Length <= myMaximumFileSizeInBytes) AndAlso (f.LastWriteTime >= myMinimumFileLastWriteTime) AndAlso (f.LastWriteTime <= myMaximumFileLastWriteTime) Then
                    result.Add(f)
                End If
            Next
        Catch ex As Exception
            CheckException(ex)
        End Try

        ' myIsAborted is checked before each subfolder and after each recursive call, so a cancel
        ' or Abort raised deep in the tree unwinds without starting another folder.
        If myIncludeSubfolders And (Not myIsAborted) Then
            '  subdirectories
            Try
                For Each dir As DirectoryInfo In startDirectory.GetDirectories()
                    If myIsAborted Then
                        Exit For
                    End If
                    Try
                        FindFiles(result, dir)
                        If myIsAborted Then
                            Exit For
                        End If
                    Catch ex As Exception When ex IsNot myReportedException
                        CheckException(ex)
                        If myIsAborted Then Exit For
                    End Try
                Next
            Catch ex As Exception When ex IsNot myReportedException
                CheckException(ex)
            End Try
        End If
    End Sub


#End Region

#Region "properties"

    ''' <summary>
    ''' The size limits are stored in myFileSizeUnit units; the InBytes fields are derived from them
    ''' only when Search starts.
    ''' </summary>
    Private myStartFolderName As String = String.Empty
    Private myFileNamePattern As String = DefaultFileNamePattern
    Private myIncludeSubfolders As Boolean = True
    Private myMinimumFileSize As Long
    Private myMaximumFileSize As Long = Long.MaxValue
    Private myFileSizeUnit As FileSizeUnit = FileSizeUnit.Bytes
    Private myMinimumFileSizeInBytes As Long
    Private myMaximumFileSizeInBytes As Long = Long.MaxValue
    Private myMinimumFileLastWriteTime As System.DateTime = System.DateTime.MinValue
    Private myMaximumFileLastWriteTime As System.DateTime = System.DateTime.MaxValue


    ''' <summary>
    ''' An empty start folder is refused here, although an empty value set through StartFolderName
    ''' later is accepted and means the current directory.
    ''' </summary>
    Public Sub New(ByVal startFolderName As String)
        MyBase.New()

        InitializeComponent()

        If String.IsNullOrEmpty(startFolderName) Then Throw New ArgumentNullException("startFolderName")
        myStartFolderName = startFolderName

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal startFolderName As String, ByVal fileNamePattern As String)
        MyBase.New()

        InitializeComponent()

        If String.IsNullOrEmpty(startFolderName) Then Throw New ArgumentNullException("startFolderName")
        If String.IsNullOrEmpty(fileNamePattern) Then Throw New ArgumentNullException("fileNamePattern")
        myStartFolderName = startFolderName
        myFileNamePattern = fileNamePattern


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal startFolderName As String, ByVal includeSubfolders As Boolean)
        MyBase.New()

        InitializeComponent()

        If String.IsNullOrEmpty(startFolderName) Then Throw New ArgumentNullException("startFolderName")

        myStartFolderName = startFolderName
        myIncludeSubfolders = includeSubfolders


        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal startFolderName As String, ByVal fileNamePattern As String, ByVal includeSubfolders As Boolean)
        MyBase.New()

        InitializeComponent()

        If String.IsNullOrEmpty(startFolderName) Then Throw New ArgumentNullException("startFolderName")
        If String.IsNullOrEmpty(fileNamePattern) Then Throw New ArgumentNullException("fileNamePattern")

        myStartFolderName = startFolderName
        myFileNamePattern = fileNamePattern
        myIncludeSubfolders = includeSubfolders

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property StartFolderName() As String
        Get
            Return myStartFolderName
        End Get
        Set(ByVal value As String)
            ' Only Nothing is refused, so an empty string can be set, and Search replaces it with
            ' the current directory.
            If value Is Nothing Then Throw New ArgumentNullException("StartFolderName")
            If myIsRunning Then Throw New InvalidOperationException("StartFolderName cannot be set while the search is running.")
            ' The change event fires only on a real change, so setting the same value again raises
            ' nothing.
            If value <> myStartFolderName Then
                myStartFolderName = value
                OnStartFolderNameChanged()
            End If
        End Set
    End Property

    Public Property FileNamePattern() As String
        Get
            Return myFileNamePattern
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then Throw New PropertyNullException("FileNamePattern")
            If myIsRunning Then Throw New InvalidOperationException("FileNamePattern cannot be set while the search is running.")
            If value <> myFileNamePattern Then
                myFileNamePattern = value
                OnFileNamePatternChanged()
            End If
        End Set
    End Property

    Public Property IncludeSubfolders() As Boolean
        Get
            Return myIncludeSubfolders
        End Get
        Set(ByVal value As Boolean)
            If myIsRunning Then Throw New InvalidOperationException("IncludeSubfolders cannot be set while the search is running.")
            If value <> myIncludeSubfolders Then
                myIncludeSubfolders = value
                OnIncludeSubfoldersChanged()
            End If
        End Set
    End Property

    Public Property MinimumFileSize() As Long
        Get
            Return myMinimumFileSize
        End Get
        Set(ByVal value As Long)
            If value < 0 Then Throw New PropertyOutOfRangeException("MinimumFileSize must not be negative.", "MinimumFileSize")
            If value <> myMinimumFileSize Then
                myMinimumFileSize = value
                OnMinimumFileSizeChanged()
                ' Raising the minimum above the maximum pulls the maximum up through its property,
                ' which also raises MaximumFileSizeChanged. For example, with min 0 and max 100,
                ' setting min to 200 makes max 200; the recursion stops because the maximum setter
                ' then sees 200 is not below 200.
                If (myMaximumFileSize < value) Then
                    MaximumFileSize = value
                End If
            End If
        End Set
    End Property

    Public Property MaximumFileSize() As Long
        Get
            Return myMaximumFileSize
        End Get
        Set(ByVal value As Long)
            If value < 0 Then Throw New PropertyOutOfRangeException("MaximumFileSize must not be negative.", "MaximumFileSize")
            If value <> myMaximumFileSize Then
                myMaximumFileSize = value
                OnMaximumFileSizeChanged()
                ' Lowering the maximum below the minimum pulls the minimum down in the same way,
                ' so the minimum never stays above the maximum.
                If (value < myMinimumFileSize) Then
                    MinimumFileSize = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the unit does not rescale the stored limits: a minimum of 5 keeps the number 5 and
    ''' is read in the new unit at the next Search.
    ''' </summary>
    Public Property FileSizeUnit() As FileSizeUnit
        Get
            Return myFileSizeUnit
        End Get
        Set(ByVal value As FileSizeUnit)
            If value <> myFileSizeUnit Then
                myFileSizeUnit = value
                OnFileSizeUnitChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The factor is 1024 raised to the unit's integer value; a unit of 0 or less leaves it at 1.
    ''' For example, size 3 with a unit of value 2 gives 3 * 1048576 = 3145728.
    ''' </summary>
    Public Shared Function GetFileSizeInBytes(ByVal size As Long, ByVal unit As FileSizeUnit) As Long
        If size < 0 Then Throw New ArgumentOutOfRangeException("size", "size must not be negative.")
        Dim factor As Long = 1
        For i As Integer = 1 To CType(unit, Integer)
            factor *= 1024
        Next i
        ' Comparing against Long.MaxValue \ factor catches an overflow before the multiply, so too
        ' large a size is clamped to Long.MaxValue. The default maximum of Long.MaxValue therefore
        ' stays unlimited in any unit.
        If size <= Long.MaxValue \ factor Then
            Return size * factor
        Else
            Return Long.MaxValue
        End If
    End Function


    Public Property MinimumFileLastWriteTime() As DateTime
        Get
            Return myMinimumFileLastWriteTime
        End Get
        Set(ByVal value As DateTime)
            If value <> myMinimumFileLastWriteTime Then
                myMinimumFileLastWriteTime = value
                OnMinimumFileLastWriteTimeChanged()
                ' Moving the earliest time past the latest drags the latest along through its
                ' property, in the same way as the size limits.
                If (myMaximumFileLastWriteTime < value) Then
                    MaximumFileLastWriteTime = value
                End If
            End If
        End Set
    End Property

    Public Property MaximumFileLastWriteTime() As DateTime
        Get
            Return myMaximumFileLastWriteTime
        End Get
        Set(ByVal value As DateTime)
            If value <> myMaximumFileLastWriteTime Then
                myMaximumFileLastWriteTime = value
                OnMaximumFileLastWriteTimeChanged()
                If (value < myMinimumFileLastWriteTime) Then
                    MinimumFileLastWriteTime = value
                End If
            End If
        End Set
    End Property

#End Region

#Region "Running"

    ''' <summary>
    ''' Shared by Search and every level of FindFiles; Search resets myIsAborted and
    ''' myReportedException at the start of each run.
    ''' </summary>
    Private myIsRunning As Boolean
    Private myIsAborted As Boolean
    Private myReportedException As Exception

    ''' <summary>
    ''' GetTotalBytes adds up the Length of each collected file in a Long.
    ''' </summary>
    Public Class FileInfoCollection
        Inherits UniqueReferenceItemsCollection(Of FileInfo)

        Public Function GetTotalBytes() As Long
            Dim result As Long
            For Each file As FileInfo In Me
                result += file.Length
            Next file
            Return result
        End Function
    End Class

    Public Function Search() As FileInfoCollection
        ' Refuses re-entry, such as a call from an EnterDirectory or SearchError handler while the
        ' walk is in progress.
        If myIsRunning Then Throw New InvalidOperationException("Search cannot be called during a running search operation.")
        Try
            myIsRunning = True
            Dim result As New FileInfoCollection
            ' Clearing these makes a previous Abort or reported exception have no effect on this
            ' run.
            myIsAborted = False
            myReportedException = Nothing
            ' The default is written to the field and announced, so StartFolderName shows the
            ' current directory after the search.
            If StartFolderName.Length = 0 Then
                myStartFolderName = Directory.GetCurrentDirectory()
                OnStartFolderNameChanged()
            End If
            If FileNamePattern.Length = 0 Then
                myFileNamePattern = DefaultFileNamePattern
                OnFileNamePatternChanged()
            End If
            ' The limits are converted once per run, and FindFiles compares file lengths against
            ' these byte values.
            myMinimumFileSizeInBytes = GetFileSizeInBytes(myMinimumFileSize, myFileSizeUnit)
            myMaximumFileSizeInBytes = GetFileSizeInBytes(myMaximumFileSize, myFileSizeUnit)

            ' An exception rethrown by CheckException leaves Search here without a result, while
            ' the Finally still clears myIsRunning so Search can be called again.
            FindFiles(result, New DirectoryInfo(StartFolderName))

            ' After a cancel or Abort this is the partial list of files found before the walk
            ' stopped.
            Return result

        Finally
            myIsRunning = False
        End Try
    End Function

    ''' <summary>
    ''' Only sets the flag. FindFiles sees it before the next subfolder, so a folder whose files are
    ''' being listed is finished first.
    ''' </summary>
    Public Sub Abort()
        myIsAborted = True
    End Sub

    ''' <summary>
    ''' Stays True after an aborted Search returns, until the next Search resets it.
    ''' </summary>
    Public ReadOnly Property IsAborted() As Boolean
        Get
            Return myIsAborted
        End Get
    End Property

#End Region

End Class
