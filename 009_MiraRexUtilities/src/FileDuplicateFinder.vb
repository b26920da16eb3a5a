''' <summary>
''' Finds groups of files whose contents are identical. FindDuplicateFiles copies the input into a
''' list and sorts it with a content-based comparer, which puts identical files next to each other.
''' It then walks neighbouring pairs and gathers each run of equal files into a group, ordered by
''' path. Comparisons whose contents differ raise FilesCompared through the comparer's abortable
''' event. After Abort, the comparer reports every pair as equal and the run returns Nothing.
''' </summary>
Public Class FileDuplicateFinder


  ' Declares an event and its method to raise it.

  Public Event FilesCompared As EventHandler(Of FilesComparedEventArgs)

  Protected Sub OnFilesCompared(ByVal e As FilesComparedEventArgs)
    If e Is Nothing Then Throw New ArgumentNullException("e")
    RaiseEvent FilesCompared(Me, e)
  End Sub


#Region " Private Classes "

  ''' <summary>
  ''' Two FileInfo objects count as the same file when they are one instance or share a full path.
  ''' The hash also uses FullName, so equal objects always hash alike.
  ''' </summary>
  Private Class FileInfoEqualityComparer
    Implements IEqualityComparer(Of System.IO.FileInfo)

    Public Overloads Function Equals(ByVal x As System.IO.FileInfo, ByVal y As System.IO.FileInfo) As Boolean Implements IEqualityComparer(Of System.IO.FileInfo).Equals
      If x Is Nothing Then Throw New ArgumentNullException("x")
      If y Is Nothing Then Throw New ArgumentNullException("y")
      Return x Is y Or x.FullName = y.FullName
    End Function

    Public Overloads Function GetHashCode(ByVal obj As System.IO.FileInfo) As Integer Implements IEqualityComparer(Of System.IO.FileInfo).GetHashCode
      If obj Is Nothing Then Throw New ArgumentNullException("obj")
      Return obj.FullName.GetHashCode
    End Function

  End Class


  ''' <summary>
  ''' Orders files by full path, ignoring case. It is used only to arrange the files inside each
  ''' finished group.
  ''' </summary>
  Private Class AlphabeticalFileInfoComparer
    Implements IComparer(Of System.IO.FileInfo)

    Public Function Compare(ByVal x As System.IO.FileInfo, ByVal y As System.IO.FileInfo) As Integer Implements IComparer(Of System.IO.FileInfo).Compare
      If x Is Nothing Then Throw New ArgumentNullException("x")
      If y Is Nothing Then Throw New ArgumentNullException("y")
      Return String.Compare(x.FullName, y.FullName, StringComparison.OrdinalIgnoreCase)
    End Function

  End Class


  ''' <summary>
  ''' StreamComparer decides the order: shorter files sort first. Only the two content-differing
  ''' outcomes raise FilesComparedAbortable, so a length mismatch gives no handler a chance to
  ''' abort.
  ''' </summary>
  Private Class FileComparer
    Implements IComparer(Of System.IO.FileInfo)

    ' Declares an event and its method to raise it.

    Public Event FilesComparedAbortable As EventHandler(Of FilesComparedAbortableEventArgs)

    ''' <summary>
    ''' Results are cached per pair, with files matched by path. The comparer lives as long as its
    ''' FileDuplicateFinder, so pairs from earlier runs are answered here without rereading the
    ''' files.
    ''' </summary>
    Private cache As New ComparisonResultCache(Of System.IO.FileInfo)(New FileInfoEqualityComparer)
    Private isAborted As Boolean

    Protected Sub OnFilesComparedAbortable(ByVal e As FilesComparedAbortableEventArgs)
      If e Is Nothing Then Throw New ArgumentNullException("e")
      RaiseEvent FilesComparedAbortable(Me, e)
    End Sub

    Friend Sub ResetAbort()
      isAborted = False
    End Sub

    Public Function Compare(ByVal x As System.IO.FileInfo, ByVal y As System.IO.FileInfo) As Integer Implements IComparer(Of System.IO.FileInfo).Compare
      If x Is Nothing Then Throw New ArgumentNullException("x")
      If y Is Nothing Then Throw New ArgumentNullException("y")

      ' Once aborted, every pair reports equal, so a sort in progress ends quickly without reading
      ' more files. The caller then discards that order.
      If isAborted OrElse x Is y OrElse x.FullName = y.FullName Then Return 0

      Dim returnValue As Integer
      If cache.Retrieve(x, y, returnValue) Then Return returnValue

      Select Case StreamComparer.Compare(x, y)
        Case StreamComparer.ComparisonResult.Identical
          returnValue = 0

        Case StreamComparer.ComparisonResult.Shorter
          returnValue = -1

        Case StreamComparer.ComparisonResult.ContentSmaller
          returnValue = -1
          Dim e As New FilesComparedAbortableEventArgs(x, y)
          OnFilesComparedAbortable(e)
          ' A handler that set Aborted switches this comparer into the all-equal mode until
          ' ResetAbort. The current result is still cached.
          If e.Aborted Then isAborted = True

        Case StreamComparer.ComparisonResult.Longer
          returnValue = 1

        Case StreamComparer.ComparisonResult.ContentGreater
          returnValue = 1
          Dim e As New FilesComparedAbortableEventArgs(x, y)
          OnFilesComparedAbortable(e)
          If e.Aborted Then isAborted = True

      End Select

      cache.Add(x, y, returnValue)
      Return returnValue
    End Function

  End Class

#End Region


  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")> _
  Public Class IdenticalFilesGroup
    Inherits Collections.NonNullItemsCollection(Of System.IO.FileInfo)

    ''' <summary>
    ''' Matches the full path, so a file with the same name in another folder does not count.
    ''' </summary>
    Public Overloads Function Contains(ByVal fullName As String) As Boolean
      If fullName Is Nothing Then Throw New ArgumentNullException("fullName")
      For Each returnValue As System.IO.FileInfo In Me
        If returnValue.FullName = fullName Then Return True
      Next
      Return False
    End Function

    ''' <summary>
    ''' Matches only the name part, so a member of any folder with that name returns True.
    ''' </summary>
    Public Function ContainsFileName(ByVal fileName As String) As Boolean
      If fileName Is Nothing Then Throw New ArgumentNullException("fileName")
      For Each returnValue As System.IO.FileInfo In Me
        If returnValue.Name = fileName Then Return True
      Next
      Return False
    End Function

  End Class

  Public Class IdenticalFilesGroupCollection
    Inherits Collections.NonNullItemsCollection(Of IdenticalFilesGroup)
  End Class


  Private WithEvents myComparer As New FileComparer
  Private myIsRunning, myIsAborted As Boolean

  ''' <summary>
  ''' Forwards the comparison to FilesCompared subscribers. If Abort was called, possibly by one of
  ''' them, it marks the args so the comparer stops.
  ''' </summary>
  Private Sub myComparer_FilesComparedAbortable(ByVal sender As Object, ByVal e As FilesComparedAbortableEventArgs) Handles myComparer.FilesComparedAbortable
    OnFilesCompared(e)
    If myIsAborted Then e.Aborted = True
  End Sub


  Public Function FindDuplicateFiles(ByVal fileNames As IEnumerable(Of System.IO.FileInfo)) As IdenticalFilesGroupCollection
    If fileNames Is Nothing Then Throw New ArgumentNullException("fileNames")
    ' Rejects re-entry, for example from a FilesCompared handler. The Finally block clears the
    ' flag.
    If myIsRunning Then Throw New InvalidOperationException("FindDuplicateFiles must not be called recursively.")

    myIsRunning = True
    myIsAborted = False
    ' Both abort flags are cleared. Otherwise an abort left over from a previous run would make
    ' every comparison return 0.
    myComparer.ResetAbort()

    Try
      Dim fileNames_Sorted As New List(Of System.IO.FileInfo)
      For Each fileName As System.IO.FileInfo In fileNames
        fileNames_Sorted.Add(fileName)
      Next
      fileNames_Sorted.Sort(myComparer)
      If myIsAborted Then
        myIsRunning = False
        ' An aborted run yields Nothing, not a partial collection.
        Return Nothing
      End If

      Dim returnValue As New IdenticalFilesGroupCollection
      Dim identicalFiles As IdenticalFilesGroup = Nothing
      Dim alphabeticalComparer As IComparer(Of System.IO.FileInfo) = New AlphabeticalFileInfoComparer
      ' With sorted A, B, C, D where A, B and C match: i=1 opens group [A, B], i=2 adds C, and i=3
      ' finds a mismatch and closes the group. Fewer than two files return an empty collection.
      For i As Integer = 1 To fileNames_Sorted.Count - 1
        If myIsAborted Then
          myIsRunning = False
          Return Nothing
        End If

        Dim previusFile As System.IO.FileInfo = fileNames_Sorted.Item(i - 1)
        Dim thisFile As System.IO.FileInfo = fileNames_Sorted.Item(i)

        If myComparer.Compare(previusFile, thisFile) = 0 Then
          If identicalFiles Is Nothing Then
            identicalFiles = New IdenticalFilesGroup
            identicalFiles.Add(previusFile)
            ' The group joins the result as soon as it is created, so later additions need no
            ' re-adding.
            returnValue.Add(identicalFiles)
          End If
          identicalFiles.Add(thisFile)

        Else
          If identicalFiles IsNot Nothing Then
            identicalFiles.Sort(alphabeticalComparer)
          End If
          identicalFiles = Nothing
        End If
      Next
      ' A group reaching the end of the list is never closed by a mismatch, so it is sorted here.
      If identicalFiles IsNot Nothing Then
        identicalFiles.Sort(alphabeticalComparer)
      End If

      Return returnValue

    Finally
      myIsRunning = False
    End Try
  End Function

  ''' <summary>
  ''' Sets only a flag. During the sort it takes effect at the next content-differing comparison,
  ''' and during grouping at the next iteration.
  ''' </summary>
  Public Sub Abort()
    myIsAborted = True
  End Sub

  ''' <summary>
  ''' Stays True after an aborted run until the next FindDuplicateFiles call clears it.
  ''' </summary>
  Public ReadOnly Property IsAborted() As Boolean
    Get
      Return myIsAborted
    End Get
  End Property

End Class
