' Collects the full paths of files under a folder once, when the object is built, and then serves
' that fixed list through both generic and non-generic enumeration. Both constructors make a
' single DirectoryInfo.GetFiles call. Later changes on disk are not seen, and a missing folder
' fails in the constructor rather than during enumeration.
Imports System.IO
Imports System.Diagnostics.CodeAnalysis

<SuppressMessage("Microsoft.Naming", "CA1710:IdentifiersShouldHaveCorrectSuffix")> _
Public Class FileNameSearcher
    Implements IEnumerable(Of String)

    ''' <summary>
    ''' Only the constructors fill this list; the enumerators read it and never change it.
    ''' </summary>
    Private myFileNames As New List(Of String)

    Public Sub New(ByVal parentFolderName As String, ByVal fileNamePattern As String, ByVal searchOption As SearchOption)
        MyBase.New()
        If String.IsNullOrEmpty(parentFolderName) Then Throw New ArgumentNullException("parentFolderName")
        ' An empty pattern is rejected with the same exception as Nothing.
        If String.IsNullOrEmpty(fileNamePattern) Then Throw New ArgumentNullException("fileNamePattern")
        For Each fileInfo As FileInfo In New DirectoryInfo(parentFolderName).GetFiles(fileNamePattern, searchOption)
            myFileNames.Add(fileInfo.FullName)
        Next fileInfo
    End Sub

    Public Sub New(ByVal parentFolderName As String, ByVal searchOption As SearchOption)
        MyBase.New()
        If String.IsNullOrEmpty(parentFolderName) Then Throw New ArgumentNullException("parentFolderName")
        ' The pattern "*" matches every file name, so with SearchOption.AllDirectories this lists
        ' the whole tree.
        For Each fileInfo As FileInfo In New DirectoryInfo(parentFolderName).GetFiles("*", searchOption)
            myFileNames.Add(fileInfo.FullName)
        Next fileInfo
    End Sub

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of String) Implements System.Collections.Generic.IEnumerable(Of String).GetEnumerator
        Return myFileNames.GetEnumerator()
    End Function

    <SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId:="Untyped")> _
    Public Function GetUntypedEnumerator() As System.Collections.IEnumerator
        Return myFileNames.GetEnumerator()
    End Function

    ''' <summary>
    ''' Satisfies the non-generic IEnumerable by forwarding to the public method, so both views walk
    ''' the same list.
    ''' </summary>
    Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetUntypedEnumerator()
    End Function
End Class
