Imports System.Runtime.InteropServices

''' <summary>
''' The names of the windows on the display, read through libX11 (which Mono's Windows Forms draws
''' with), so that a test sees the windows of the program run as a process of its own.
''' </summary>
Friend Module X11Windows

    <DllImport("libX11")> Private Function XOpenDisplay(ByVal name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")> Private Function XCloseDisplay(ByVal display As IntPtr) As Integer
    End Function
    <DllImport("libX11")> Private Function XDefaultRootWindow(ByVal display As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")> Private Function XQueryTree(ByVal display As IntPtr, ByVal window As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer
    End Function
    <DllImport("libX11")> Private Function XFetchName(ByVal display As IntPtr, ByVal window As IntPtr, ByRef name As IntPtr) As Integer
    End Function
    <DllImport("libX11")> Private Function XFree(ByVal data As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Opens the default display, walks its window tree depth first from the root window, and
    ''' closes the display in Finally even if the walk throws.
    ''' </summary>
    Public Function WindowNames() As List(Of String)
        Dim names As New List(Of String)
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Try
            AddNames(display, XDefaultRootWindow(display), names)
        Finally
            XCloseDisplay(display)
        End Try
        Return names
    End Function

    Private Sub AddNames(ByVal display As IntPtr, ByVal window As IntPtr, ByVal names As List(Of String))
        Dim name As IntPtr
        ' Only a window with a name gives a nonzero result and a pointer; the string belongs to
        ' Xlib, so it is copied first and then released with XFree.
        If XFetchName(display, window, name) <> 0 AndAlso name <> IntPtr.Zero Then
            names.Add(Marshal.PtrToStringAnsi(name))
            XFree(name)
        End If
        Dim root, parent, children As IntPtr
        Dim count As Integer
        ' On success children points to an array of count window ids; a zero status skips the
        ' window's subtree.
        If XQueryTree(display, window, root, parent, children, count) = 0 Then Return
        For index As Integer = 0 To count - 1
            ' Each id is pointer-sized, so child 2 on a 64-bit system is read at byte offset 16.
            AddNames(display, Marshal.ReadIntPtr(children, index * IntPtr.Size), names)
        Next
        ' Freed only after every child has been visited; the pointer stays zero when there are no
        ' children.
        If children <> IntPtr.Zero Then XFree(children)
    End Sub

End Module
