Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Provides methods to protect your data using the <see cref="Security.Cryptography.ProtectedData">protected data API</see>.
''' </summary>
''' <example>
''' <code>
'''Imports System.IO
'''Imports System.Security.Cryptography
'''Imports System.Text
'''
'''Namespace Sample.PlugIns.PasswordManagement
'''    Public Class SecuredKeePassPasswordService
'''        Implements IPasswordService
'''
'''        Private myKeePass As KeePass.Forms.MainForm
'''
'''        Private Function ReadPasswordForEntry(ByVal data As KeePass.Plugins.IPluginHost, ByVal entryUuid As KeePassLib.PwUuid) As String Implements PlugIns.IPasswordService.ReadPasswordForEntry
'''            Dim keepass As KeePass.Forms.MainForm = GetCurrentKeePassData(data)
'''            Dim entry As KeePassLib.PwEntry = FindEntry(keepass.FocusedDatabase, entryUuid)
'''
'''            If entry Is Nothing Then
'''                Throw New PasswordManagementException("GtuExceptionEntryNotPresentIn0")
'''            Else
'''                Return CryptoHelper.Decrypt(entry.Tags(GtuCryptoEntropySectionName))
'''            End If
'''        End Function
'''
'''        Private Sub UpdatePasswordForEntry(ByVal entryName As String, ByVal entryUuid As KeePassLib.PwUuid, ByVal password As String, ByVal data As KeePass.Plugins.IPluginHost) Implements PlugIns.IPasswordService.UpdatePasswordForEntry
'''            Dim keepass As KeePass.Forms.MainForm = GetCurrentKeePassData(data)
'''            Dim entry As KeePassLib.PwEntry = FindEntry(keepass.FocusedDatabase, entryUuid)
'''
'''            entry.Tags(GtuCryptoEntropySectionName) = CryptoHelper.Encrypt(password)
'''
'''            keepass.UpdateUI( _
'''                    False, _
'''                    keepass.MainContentPane.GetSelectedGroup, _
'''                    True, _
'''                    Nothing, _
'''                    True, _
'''                    Nothing, _
'''                    False _
'''            )
'''        End Sub
'''
'''        Private Function GetCurrentKeePassData(ByVal data As KeePass.Plugins.IPluginHost) As KeePass.Forms.MainForm
'''            If data Is Nothing Then Throw New ArgumentNullException("data")
'''
'''            myKeePass = CType(data.GetType.GetField("m_host", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(data), KeePass.Forms.MainForm)
'''
'''            Return myKeePass
'''        End Function
'''
'''        Private Function FindEntry(ByVal database As KeePassLib.PwDatabase, ByVal entryUuid As KeePassLib.PwUuid) As KeePassLib.PwEntry
'''            If database Is Nothing Then Throw New ArgumentNullException("database")
'''            If entryUuid Is Nothing Then Throw New ArgumentNullException("entryUuid")
'''
'''            Dim matches As List(Of KeePassLib.PwEntry)
'''
'''            matches = database.RootGroup.Entries(True).ToList
'''            matches = matches.FindAll(Function(e As KeePassLib.PwEntry) e.Uuid.EqualsValue(entryUuid) = True)
'''            
'''            If matches.Count = 0 Then
'''                Return Nothing
'''            ElseIf matches.Count = 1 Then
'''                Return matches.Item(0)
'''            Else
'''                Throw New InvalidOperationException(String.Format(My.Resources.GtuExceptionMultipleMatchingEntries, entryUuid))
'''            End If
'''        End Function
'''
'''        Private Const GtuCryptoEntropySectionName As String = "PasswordEntropy"
'''
'''    End Class
'''End Namespace
''' </code>
''' </example>
Public NotInheritable Class CryptoHelper
    ''' <summary>
    ''' This class holds only shared members and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Determines whether storing and reading data is allowed on this system.
    ''' </summary>
    ''' <value><c>true</c> if this instance is supported; otherwise, <c>false</c>.</value>
    Public Shared ReadOnly Property IsSupported() As Boolean
        Get
            ' This does a real encryption of an empty string. Only
            ' PlatformNotSupportedException maps to False; any other exception propagates.
            Try
                Encrypt(String.Empty)
                Return True
            Catch e As PlatformNotSupportedException
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The length of the entropy to be used with the
    ''' <see cref="System.Security.Cryptography.ProtectedData"/> API. 
    ''' </summary>
    Private Const EntropyLength As Integer = 64

    ''' <summary>
    ''' Encrypts the specified data.
    ''' </summary>
    ''' <param name="data">The data to encrypt.</param>
    ''' <returns>The encrypted data.</returns>
    Public Shared Function Encrypt(ByVal data As String) As String
        ' Each call draws 64 fresh random bytes of entropy, so the same text encrypts to a
        ' different result every time. The entropy is stored in clear at the start of the
        ' output because Decrypt needs it.
        Dim entropy() As Byte = New Byte(EntropyLength - 1) {}
        Dim encryptedData() As Byte
        Dim result As New System.Text.StringBuilder

        Using randomGenerator As New RNGCryptoServiceProvider()
            randomGenerator.GetBytes(entropy)
        End Using

        ' With the CurrentUser scope, only the same Windows user can decrypt the result.
        encryptedData = ProtectedData.Protect(Encoding.UTF8.GetBytes(data), entropy, DataProtectionScope.CurrentUser)

        ' The output format is 128 uppercase hex characters of entropy followed by two per
        ' encrypted byte, for example 10 becomes "0A". Decrypt depends on this exact layout.
        For Each singleEntropyChar As Byte In entropy
            result.Append(singleEntropyChar.ToString("X2"))
        Next

        For Each singleDataChar As Byte In encryptedData
            result.Append(singleDataChar.ToString("X2"))
        Next

        Return result.ToString
    End Function

    ''' <summary>
    ''' Decrypts the specified encrypted data.
    ''' </summary>
    ''' <param name="encryptedData">The encrypted data.</param>
    ''' <returns>The decrypted data.</returns>
    Public Shared Function Decrypt(ByVal encryptedData As String) As String
        Dim encrypted() As Byte
        Dim entropy() As Byte = New Byte(EntropyLength - 1) {}
        Dim decrypted() As Byte

        If encryptedData Is Nothing Then Throw New ArgumentNullException("encryptedData")
        ' Hex needs an even length, and the 128-character entropy prefix must be present.
        If (encryptedData.Length Mod 2) <> 0 Or encryptedData.Length < EntropyLength * 2 Then Throw New ArgumentException("encryptedData is invalid", "encryptedData")

        ' The number of encrypted bytes is half the length minus the 64 entropy bytes. For
        ' example, 300 characters give 150 bytes, of which 86 are encrypted data, with an
        ' upper bound of 85.
        ReDim encrypted(encryptedData.Length \ 2 - EntropyLength - 1)

        For charIndex As Integer = 0 To 2 * EntropyLength - 1 Step 2
            ' Convert.ToInt32 with base 16 throws FormatException on non-hex characters.
            entropy(charIndex \ 2) = CByte(Convert.ToInt32(encryptedData.Substring(charIndex, 2), 16))
        Next

        For byteIndex As Integer = 0 To encrypted.Length - 1
            ' The offset (64 + index) * 2 skips the hex entropy prefix.
            encrypted(byteIndex) = CByte(Convert.ToInt32(encryptedData.Substring((EntropyLength + byteIndex) * 2, 2), 16))
        Next

        ' Unprotect throws CryptographicException when the data was protected by another user
        ' or has been altered.
        decrypted = ProtectedData.Unprotect(encrypted, entropy, DataProtectionScope.CurrentUser)

        Return Encoding.UTF8.GetString(decrypted)
    End Function
End Class
