Imports System
Imports System.Net
Imports Microsoft.VisualBasic

''' <summary>Common Ftp functions shared between the Ftp file get/put handlers.</summary>
Public Class FtpHandlerCommon
    Private mySourceUri As Uri
    Private myUserName As String
    Private myPassword As String
    Private myUsePassiveModeFtp As Boolean

    ''' <summary>Constructor.</summary>
    ''' <param name="sourceUri">Base URI to the FTP server to access.</param>
    ''' <param name="userName">Name to use to log in to the Ftp server.</param>
    ''' <param name="password">Password to use to log in to the Ftp server.</param>
    ''' <param name="usePassiveModeFtp">Whether or not to use Passive Mode Ftp for this transfer.</param>
    ''' <seealso cref="System.Net.FtpWebRequest.UsePassive">System.Net.FtpWebRequest.UsePassive</seealso>
    Public Sub New(ByVal sourceUri As Uri, ByVal userName As String, ByVal password As String, ByVal usePassiveModeFtp As Boolean)
        If sourceUri Is Nothing Then Throw New ArgumentNullException("sourceUri")
        ' An empty name is rejected along with null, and both raise ArgumentNullException.
        If String.IsNullOrEmpty(userName) Then Throw New ArgumentNullException("userName")
        ' An empty password is rejected along with null, and both raise ArgumentNullException.
        If String.IsNullOrEmpty(password) Then Throw New ArgumentNullException("password")
        mySourceUri = sourceUri
        myUserName = userName
        myPassword = password
        myUsePassiveModeFtp = usePassiveModeFtp
    End Sub

    ''' <summary>Creates a System.Net.FtpWebRequest initialized for this task.</summary>
    ''' <param name="relativePath">Relative path from the base URI specified in the constructor for the file to be 
    ''' the source or target of the transfer.</param>
    ''' <returns>An initialized WebRequest.</returns>
    Public Function CreateRequest(ByVal relativePath As String) As System.Net.FtpWebRequest
        Dim targetUri As Uri
        ' A null or empty path targets the base URI itself.
        If String.IsNullOrEmpty(relativePath) Then
            targetUri = mySourceUri
        ElseIf mySourceUri.ToString.EndsWith("/", StringComparison.Ordinal) Then
            targetUri = New Uri(mySourceUri.ToString() & relativePath)
        Else
            targetUri = New Uri(mySourceUri.ToString() & "/" & relativePath)
        End If

        ' WebRequest.Create picks the request type from the URI scheme, so a base URI that is
        ' not ftp makes this cast throw InvalidCastException.
        CreateRequest = DirectCast(System.Net.WebRequest.Create(targetUri), System.Net.FtpWebRequest)
        ' Each request gets its own NetworkCredential built from the constructor values.
        CreateRequest.Credentials = New NetworkCredential(myUserName, myPassword)
        CreateRequest.UsePassive = myUsePassiveModeFtp
        ' With KeepAlive False the control connection is closed after each request instead of
        ' being reused.
        CreateRequest.KeepAlive = False
        ' Setting Proxy to Nothing makes the request go straight to the server, bypassing any
        ' default proxy configured for the process.
        CreateRequest.Proxy = Nothing
    End Function

    ''' <summary>Creates a System.Net.FtpWebRequest initialized for this task.</summary>
    ''' <returns>An initialized WebRequest.</returns>
    Public Function CreateRequest() As System.Net.FtpWebRequest
        ' Nothing selects the base URI branch of CreateRequest(relativePath).
        Return CreateRequest(Nothing)
    End Function
End Class
