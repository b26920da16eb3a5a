Imports System.IO
Imports MiraRex.Utilities
Imports Xunit

''' <summary>
''' xUnit makes a new instance for each test, so each test gets its own GUID-named folder under the
''' temp path, and Dispose deletes it recursively afterwards.
''' </summary>
Public Class FileToolsTests
  Implements IDisposable

  Private ReadOnly myFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "MiraRexUtilitiesTests", Guid.NewGuid().ToString("N"))

  ''' <summary>
  ''' Writes a file below the test folder, creating any missing folders on its path, and returns its
  ''' full name.
  ''' </summary>
  Private Function NewFile(ByVal relativeName As String, ByVal content As String) As String
    Dim fullName As String = IO.Path.Combine(myFolder, relativeName)
    Directory.CreateDirectory(IO.Path.GetDirectoryName(fullName))
    File.WriteAllText(fullName, content)
    Return fullName
  End Function

  Public Sub Dispose() Implements IDisposable.Dispose
    If Directory.Exists(myFolder) Then Directory.Delete(myFolder, True)
  End Sub

  <Fact>
  Public Sub FolderReplicatorMirrorsTheSourceFolder()
    NewFile("source/a.txt", "a")
    NewFile("source/sub/b.txt", "b")
    NewFile("target/old.txt", "old")
    Dim replicator As New FolderReplicator()
    ' With the last argument True the subfolder is copied too, and old.txt, which the source
    ' lacks, is deleted from the target.
    replicator.Replicate(IO.Path.Combine(myFolder, "source"), IO.Path.Combine(myFolder, "target"), True)
    Assert.Equal("b", File.ReadAllText(IO.Path.Combine(myFolder, "target/sub/b.txt")))
    Assert.True(File.Exists(IO.Path.Combine(myFolder, "target/a.txt")))
    Assert.False(File.Exists(IO.Path.Combine(myFolder, "target/old.txt")))
    Assert.Equal(2, replicator.FilesCopied)
    Assert.Equal(1, replicator.FilesDeleted)
    Assert.Equal(0, replicator.Errors)
  End Sub

  <Fact>
  Public Sub FolderReplicatorCreatesTheTargetAndLeavesSubfoldersWhenNotRecursive()
    NewFile("source/a.txt", "a")
    NewFile("source/sub/b.txt", "b")
    Dim replicator As New FolderReplicator()
    ' The target folder does not exist yet and must be created; with False the subfolder is left
    ' out.
    replicator.Replicate(IO.Path.Combine(myFolder, "source"), IO.Path.Combine(myFolder, "target"), False)
    Assert.Equal("a", File.ReadAllText(IO.Path.Combine(myFolder, "target/a.txt")))
    Assert.False(Directory.Exists(IO.Path.Combine(myFolder, "target/sub")))
    Assert.Equal(0, replicator.Errors)
  End Sub

  <Fact>
  Public Sub SearchersFindFilesByPatternAndSize()
    NewFile("a.txt", "12345")
    NewFile("b.log", "1")
    NewFile("sub/c.txt", "1")
    Dim searcher As New FileInfoSearcher(myFolder, "*.txt", True)
    ' Sorted, since the test does not rely on the order in which files are found.
    Assert.Equal({"a.txt", "c.txt"}, searcher.Search().Select(Function(info) info.Name).OrderBy(Function(name) name))
    ' a.txt has five bytes and c.txt one, so a minimum of 2 leaves a.txt only.
    searcher.MinimumFileSize = 2
    Assert.Equal({"a.txt"}, searcher.Search().Select(Function(info) info.Name))
    ' FileNameSearcher yields full paths; top-directory-only finds a.txt, all directories also
    ' finds sub/c.txt.
    Assert.Equal({"a.txt"}, New FileNameSearcher(myFolder, "*.txt", SearchOption.TopDirectoryOnly).Select(Function(name) IO.Path.GetFileName(name)))
    Assert.Equal(2, New FileNameSearcher(myFolder, "*.txt", SearchOption.AllDirectories).Count())
  End Sub

  <Fact>
  Public Sub FileInfoSearcherTakesAnEmptyPatternAsEveryFile()
    NewFile("a.txt", "1")
    NewFile("sub/b.log", "1")
    Dim searcher As New FileInfoSearcher() With {.StartFolderName = myFolder, .FileNamePattern = ""}
    ' An empty pattern matches every file, here a.txt and sub/b.log, and the count of 2 shows the
    ' subfolder is searched too.
    Assert.Equal(2, searcher.Search().Count)
  End Sub

  <Fact>
  Public Sub FileInfoSearcherReportsAnErrorInANestedFolderOnce()
    NewFile("sub/deeper/a.txt", "a")
    Dim searcher As New FileInfoSearcher(myFolder, True)
    Dim errors As Integer
    AddHandler searcher.SearchError, Sub(sender, e) errors += 1
    AddHandler searcher.EnterDirectory, Sub(sender, e)
                                          ' The fault is raised two levels down, inside sub.
                                          If e.Directory.Name = "deeper" Then Throw New IOException("deeper")
                                        End Sub
    ' The exception still leaves Search, and Function is used since Search returns a value; the
    ' event must have fired once, not once per enclosing folder.
    Assert.Throws(Of IOException)(Function() searcher.Search())
    Assert.Equal(1, errors)
  End Sub

  <Fact>
  Public Sub DuplicateFinderGroupsIdenticalFiles()
    ' "same" and "samf" have the same length but differ in their last byte, and "other" differs in
    ' length, so only 1.txt and 3.txt match.
    Dim files = {NewFile("1.txt", "same"), NewFile("2.txt", "other"), NewFile("sub/3.txt", "same"), NewFile("4.txt", "samf")}
    Dim groups = New FileDuplicateFinder().FindDuplicateFiles(files.Select(Function(name) New FileInfo(name)))
    Assert.Equal(1, groups.Count)
    Assert.Equal({"1.txt", "3.txt"}, groups(0).Select(Function(info) info.Name).OrderBy(Function(name) name))
  End Sub

  <Fact>
  Public Sub DuplicateFinderSearchesAgainAfterAnAbort()
    ' ToList makes both searches use the same FileInfo objects rather than new ones from a re-run
    ' query.
    Dim files = {NewFile("1.txt", "same"), NewFile("2.txt", "samf"), NewFile("3.txt", "same")}.Select(Function(name) New FileInfo(name)).ToList()
    Dim finder As New FileDuplicateFinder()
    Dim abort As EventHandler(Of FilesComparedEventArgs) = Sub(sender, e) finder.Abort()
    AddHandler finder.FilesCompared, abort
    ' Aborting from the FilesCompared handler makes the search return Nothing instead of groups.
    Assert.Null(finder.FindDuplicateFiles(files))
    RemoveHandler finder.FilesCompared, abort
    ' The abort must not stick: the next search finds the pair again.
    Assert.Equal({"1.txt", "3.txt"}, finder.FindDuplicateFiles(files).Single().Select(Function(info) info.Name))
  End Sub

  <Fact>
  Public Sub StreamComparerTellsLengthAndContentOrder()
    ' Each call gives a fresh MemoryStream over the string's ASCII bytes.
    Dim bytes As Func(Of String, Stream) = Function(value) New MemoryStream(Text.Encoding.ASCII.GetBytes(value))
    Assert.Equal(StreamComparer.ComparisonResult.Identical, StreamComparer.Compare(bytes("abc"), bytes("abc"), 2))
    ' A stream that is a prefix of the other is reported as Shorter, not by content.
    Assert.Equal(StreamComparer.ComparisonResult.Shorter, StreamComparer.Compare(bytes("ab"), bytes("abc"), 2))
    ' The first difference is c against d, and c is smaller.
    Assert.Equal(StreamComparer.ComparisonResult.ContentSmaller, StreamComparer.Compare(bytes("abc"), bytes("abd"), 2))
    Assert.Equal(StreamComparer.ComparisonResult.Identical, StreamComparer.Compare(NewFile("x", "same"), NewFile("y", "same")))
  End Sub

  <Fact>
  Public Sub TempFileManagerDeletesRegisteredFiles()
    Dim temp As String = NewFile("temp.tmp", "t")
    TempFileManager.Instance.RegisterTempFile(temp)
    ' A file that does not exist may be registered too; deleting the registered files must not
    ' fail on it.
    TempFileManager.Instance.RegisterTempFile(IO.Path.Combine(myFolder, "missing.tmp"))
    TempFileManager.Instance.TryDeleteRegisteredTempFiles()
    Assert.False(File.Exists(temp))
  End Sub

End Class
