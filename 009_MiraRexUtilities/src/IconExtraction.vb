Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' Extracts the icon used for files in Windows Explorer.
''' </summary>
Public Module IconExtraction
    ''' <summary>
    ''' Specifies whether the icon to be extracted is the smaller (small) or larger (large) version. 
    ''' </summary>
    Public Enum IconSize
        ''' <summary>
        ''' Indicates that the small icon is to be extracted.
        ''' </summary>
        Small

        ''' <summary>
        ''' Indicates that the large icon is to be extracted.
        ''' </summary>
        Large
    End Enum

    ''' <summary>
    ''' Extracts the icon for a file so that it doesn’t lock the file and can be deleted.
    ''' </summary>
    ''' <param name="filePath">The path to the file whose icon is requested</param>
    ''' <param name="size">Specifies whether the smaller (small) or larger (large) icon should be returned</param>
    ''' <returns>The icon used for the file by Windows Explorer. If the file didn’t exist or didn’t have an icon,
    ''' Nothing is returned.</returns>
    Public Function GetIconFromFilePath(ByVal filePath As String, ByVal size As IconSize) As Icon
        Dim fileInfo As New NativeMethods.SHFILEINFO
        Dim additionalFlags As UInt32

        If String.IsNullOrEmpty(filePath) Then Throw New ArgumentNullException("filePath")

        ' There is no Case Else. Any other value leaves the flags at 0, which equals
        ' SHGFI_LARGEICON, so it yields the large icon.
        Select Case size
            Case IconSize.Small
                additionalFlags = NativeMethods.SHGFI_SMALLICON
            Case IconSize.Large
                additionalFlags = NativeMethods.SHGFI_LARGEICON
        End Select

        ' cbSizeFileInfo must equal the managed size of SHFILEINFO so that shell32 writes only
        ' within the structure. A return of 0 means no icon info was obtained.
        Dim result As IntPtr = NativeMethods.SHGetFileInfo(filePath, Nothing, fileInfo, _
                             CUInt(Marshal.SizeOf(Of NativeMethods.SHFILEINFO)(fileInfo)), _
                             NativeMethods.SHGFI_ICON Or additionalFlags)

        If result.ToInt64 = 0 Then
            Return Nothing
        Else
            Dim ownedIcon As Icon = CType(Icon.FromHandle(fileInfo.hIcon).Clone(), Icon)
            NativeMethods.DestroyIcon(fileInfo.hIcon)
            Return ownedIcon
        End If
    End Function

    ''' <summary>
    ''' Provides access to unmanaged functions.
    ''' </summary>
    Private Class NativeMethods
        ''' <summary>
        ''' The private constructor keeps this holder of declarations from being instantiated.
        ''' </summary>
        Private Sub New()

        End Sub
        ''' <summary>
        ''' These values are shell32 flag constants and must keep these exact values.
        ''' </summary>
        Friend Const SHGFI_ICON As UInt32 = 256
        Friend Const SHGFI_LARGEICON As UInt32 = 0
        Friend Const SHGFI_SMALLICON As UInt32 = 1
        Friend Declare Ansi Function SHGetFileInfo Lib "shell32.dll" Alias "SHGetFileInfo" _
        (ByVal pszPath As String, _
            ByVal dwFileAttributes As UInt32, _
            ByRef psfi As SHFILEINFO, _
            ByVal cbSizeFileInfo As UInt32, _
            ByVal uFlags As UInt32) As IntPtr
        Friend Declare Function DestroyIcon Lib "user32.dll" Alias "DestroyIcon" _
        (ByVal hIcon As IntPtr) As Boolean

        Friend Structure SHFILEINFO
            Dim hIcon As IntPtr ' The handle to the icon that represents the file
            Dim iIcon As IntPtr ' The index of the icon image within the system image list
            Dim dwAttributes As UInt32
            ''' <summary>
            ''' The fixed sizes of 260 and 80 characters follow the Win32 SHFILEINFO layout.
            ''' Changing them shifts what shell32 writes into the structure.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
            Dim szDisplayName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)>
            Dim szTypeName As String
        End Structure
    End Class
End Module
