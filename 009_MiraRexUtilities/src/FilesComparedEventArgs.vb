' Event data for a comparison of two files: the base type holds both files as required, read-only
' FileInfo objects. The abortable subtype adds a writable Aborted flag that a handler can set on
' the same instance it received.
Imports System.IO

Public Class FilesComparedEventArgs : Inherits EventArgs

    Private myFile1, myFile2 As FileInfo

    Public Sub New(ByVal file1 As FileInfo, ByVal file2 As FileInfo)
        If file1 Is Nothing Then Throw New ArgumentNullException("file1")
        If file2 Is Nothing Then Throw New ArgumentNullException("file2")
        myFile1 = file1
        myFile2 = file2
    End Sub


    Public ReadOnly Property File1() As FileInfo
        Get
            Return myFile1
        End Get
    End Property

    Public ReadOnly Property File2() As FileInfo
        Get
            Return myFile2
        End Get
    End Property
End Class

<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId:="Abortable")> _
Public Class FilesComparedAbortableEventArgs : Inherits FilesComparedEventArgs

    Private myAborted As Boolean

    Public Sub New(ByVal file1 As FileInfo, ByVal file2 As FileInfo)
        MyBase.New(file1, file2)
    End Sub

    ''' <summary>
    ''' Starts False; because every handler gets the same object, a value set by one is visible to
    ''' whoever holds that instance.
    ''' </summary>
    Public Property Aborted() As Boolean
        Get
            Return myAborted
        End Get
        Set(ByVal value As Boolean)
            myAborted = value
        End Set
    End Property


End Class
