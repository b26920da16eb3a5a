Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports MiraRex.Utilities

Namespace StringEncrypters
    ''' <summary>
    ''' Encrypts or decrypts strings using a password.
    ''' </summary>
    Public Class SymmetricPasswordEncrypter
        Implements IStringEncrypter
        Implements IDisposable

        ''' <summary>The maximum possible length of an unencrypted string is
        ''' determined by the size the of the array which is used to store the encrypted version</summary>
        Public Const DefaultOverheadLength As Integer = 64
        'wird initialisiert bei erster Instantiierung:
        Private Shared InitializationVector(15) As Byte
        ''' <summary>
        ''' Set on the first SetProperties call once the shared vector is filled, so later instances
        ''' skip refilling it.
        ''' </summary>
        Private Shared IsInitilizationVectorInitialized As Boolean
        ''' <summary>
        ''' Key bytes derived from the password by AdjustPassword and used for every encryptor and
        ''' decryptor this instance creates.
        ''' </summary>
        Private myPassword() As Byte
        ''' <summary>
        ''' Added to the caller's length in MaxEncryptedLength; SetProperties rejects negative
        ''' values.
        ''' </summary>
        Private myOverheadLength As Integer
        ''' <summary>
        ''' Owned by this instance: SetProperties overwrites its Padding and Dispose disposes it.
        ''' </summary>
        Private myAlgorithm As SymmetricAlgorithm

        ''' <summary>
        ''' Turns the password's UTF-8 bytes into a legal key by truncating them. The key is capped
        ''' at MaxSize/8 bytes, otherwise rounded down to a multiple of SkipSize/8. For example, 20
        ''' bytes with MinSize 128, MaxSize 256 and SkipSize 64 give (20 \ 8) * 8 = 16 bytes, a
        ''' 128-bit key. Bytes beyond the chosen size are dropped.
        ''' </summary>
        Private Function AdjustPassword(ByVal password As String, ByVal sizes As KeySizes) As Byte()
            Dim UTF As New UTF8Encoding
            Dim Bytes() As Byte = UTF.GetBytes(password)
            Dim Size As Integer
            If Bytes.Length * 8 > sizes.MaxSize Then
                'too long password:
                Size = sizes.MaxSize \ 8
            ElseIf sizes.SkipSize = 0 Then
                ' A SkipSize of zero allows no steps, so the full length is kept and only the
                ' MinSize check below can reject it.
                Size = Bytes.Length
            Else
                Size = (Bytes.Length \ (sizes.SkipSize \ 8)) * (sizes.SkipSize \ 8)
            End If
            ' Runs after the rounding, so a password can fail because of its rounded length; e.g.
            ' 15 bytes round to 8 bytes, 64 bits, which is below a MinSize of 128.
            If Size * 8 < sizes.MinSize Then Throw New ArgumentException("password is too short.", "password")
            Dim adjusted_password(Size - 1) As Byte
            Array.Copy(Bytes, 0, adjusted_password, 0, Size)
            Return adjusted_password
        End Function

        ''' <summary>
        ''' Common setup for all constructors: validates the arguments, derives the key from the
        ''' first LegalKeySizes entry only, takes the algorithm and fills the shared vector once. An
        ''' empty password is rejected just like Nothing.
        ''' </summary>
        Private Sub SetProperties(ByVal password As String, ByVal overheadLength As Integer, ByVal algorithm As SymmetricAlgorithm)
            If password Is Nothing OrElse password.Length = 0 Then Throw New ArgumentNullException("password")
            If overheadLength < 0 Then Throw New ArgumentOutOfRangeException("overheadLength", "overheadLength must not be negative.")
            If algorithm Is Nothing Then Throw New ArgumentNullException("algorithm")
            myPassword = AdjustPassword(password, algorithm.LegalKeySizes(0))
            myOverheadLength = overheadLength
            myAlgorithm = algorithm
            ' Zero padding pairs with the NUL that Encrypt appends: Decrypt cuts the text at the
            ' first zero character, which also drops the padding bytes.
            myAlgorithm.Padding = PaddingMode.Zeros
            ' The shared 16-byte vector holds the values 0 through 15 and is the same for every
            ' instance and call, so the same text, key and algorithm always yield the same hex
            ' string.
            If Not IsInitilizationVectorInitialized Then
                Dim i As Integer
                For i = 0 To InitializationVector.Length - 1
                    InitializationVector(i) = CByte(i)
                Next i
                IsInitilizationVectorInitialized = True
            End If
        End Sub

        ''' <summary>
        ''' The algorithm created here is kept in myAlgorithm and released by Dispose, hence the
        ''' suppressed dispose warning.
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Public Sub New(ByVal password As String)
            SetProperties(password, DefaultOverheadLength, SymmetricAlgorithm.Create)
        End Sub

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
        Public Sub New(ByVal password As String, ByVal overheadLength As Integer)
            SetProperties(password, overheadLength, SymmetricAlgorithm.Create)
        End Sub

        ''' <summary>
        ''' The passed algorithm is taken over: its Padding is set to Zeros, and disposing this
        ''' instance also disposes it.
        ''' </summary>
        Public Sub New(ByVal password As String, ByVal algorithm As SymmetricAlgorithm)
            SetProperties(password, DefaultOverheadLength, algorithm)
        End Sub

        Public Sub New(ByVal password As String, ByVal overheadLength As Integer, ByVal algorithm As SymmetricAlgorithm)
            SetProperties(password, overheadLength, algorithm)
        End Sub

        ''' <summary>
        ''' Returns (length + overhead) * 4; with the default overhead of 64, a limit of 100
        ''' characters gives 656.
        ''' </summary>
        Public Function MaxEncryptedLength(ByVal maxUnencryptedLength As Integer) As Integer Implements IStringEncrypter.MaxEncryptedLength
            Return (maxUnencryptedLength + myOverheadLength) * 4
        End Function

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
        Public Function Encrypt(ByVal unencrypted As String) As String Implements IStringEncrypter.Encrypt
            Dim hex As New StringBuilder
            Dim UTF As New UTF8Encoding
            ' The NUL terminator marks where the text ends once the ciphertext has been
            ' zero-padded to a block boundary.
            Dim Bytes() As Byte = UTF.GetBytes(unencrypted & vbNullChar)
            Dim MS As MemoryStream = Nothing
            Try 'Finally
                MS = New MemoryStream
                Try 'Finally
                    Dim CS As New CryptoStream(MS, myAlgorithm.CreateEncryptor(myPassword, InitializationVector), CryptoStreamMode.Write)
                    Try 'Finally
                        CS.Write(Bytes, 0, Bytes.Length)
                        ' Encrypts and writes the final, zero-padded block; MS.ToArray must come
                        ' after this or the last block would be missing.
                        CS.FlushFinalBlock()
                        Dim encrypted_buffer() As Byte = MS.ToArray
                        Dim b As Byte
                        For Each b In encrypted_buffer
                            ' Each byte becomes two uppercase hex digits, e.g. 10 becomes "0A", so
                            ' the result is twice as long as the ciphertext.
                            hex.Append(b.ToString("X2"))
                        Next b
                        Return hex.ToString
                    Finally
                        ' Closing the CryptoStream also closes MS, so MS is cleared first to keep
                        ' the outer Finally from disposing it again.
                        MS = Nothing
                        CS.Close()
                    End Try
                Catch ex As Exception
                    ' log unexpected exception.
                    Logging.Log(ex)
                    ' Any failure during encryption is logged and reported as an empty string
                    ' rather than thrown.
                    Return String.Empty
                End Try
            Finally
                ' MS is still set here only when the CryptoStream could not be created.
                If MS IsNot Nothing Then MS.Dispose() : MS = Nothing
            End Try
        End Function

        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
        Public Function Decrypt(ByVal encrypted As String) As String Implements IStringEncrypter.Decrypt
            Dim MS As MemoryStream = Nothing
            Dim UTF As New UTF8Encoding
            ' Hex pairs are parsed outside the Try, so a malformed pair throws to the caller. A
            ' trailing odd character is ignored because of the integer division, e.g. 5 characters
            ' give 2 bytes.
            Dim encrypted_buffer(encrypted.Length \ 2 - 1) As Byte
            Dim i As Integer
            For i = 0 To encrypted.Length \ 2 - 1
                encrypted_buffer(i) = Byte.Parse(encrypted.Substring(i * 2, 2), Globalization.NumberStyles.HexNumber)
            Next i
            MS = New MemoryStream(encrypted_buffer)
            Dim CS As CryptoStream
            Try 'Finally
                CS = New CryptoStream(MS, myAlgorithm.CreateDecryptor(myPassword, InitializationVector), CryptoStreamMode.Read)
                ' The CryptoStream now owns MS and closes it along with itself, so the local
                ' reference is dropped.
                MS = Nothing
                Try 'Finally
                    Dim Buffer(encrypted_buffer.Length - 1) As Byte
                    ' The buffer is sized to the ciphertext, and with zero padding the decrypted
                    ' bytes are no longer than that.
                    Dim BytesRead As Integer = CS.Read(Buffer, 0, encrypted_buffer.Length)
                    If BytesRead = 0 Then
                        Return String.Empty
                    Else
                        Dim s As String = UTF.GetString(Buffer, 0, BytesRead)
                        ' Cuts at the first NUL, the terminator Encrypt appended. If none is
                        ' found, IndexOf returns -1 and Substring throws; the Catch below then
                        ' logs the error and returns an empty string.
                        Return s.Substring(0, s.IndexOf(Microsoft.VisualBasic.ChrW(0)))
                    End If
                Finally
                    CS.Close()
                End Try
            Catch ex As Exception
                ' log unexpected exception.
                Logging.Log(ex)
                Return String.Empty
            Finally
                ' MS is still set here only if the CryptoStream constructor failed.
                If MS IsNot Nothing Then MS.Close() : MS = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Releases the algorithm only on the explicit Dispose path; the flag makes further calls
        ''' do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    If myAlgorithm IsNot Nothing Then myAlgorithm.Dispose() : myAlgorithm = Nothing
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        Private disposedValue As Boolean 'To detect redundant calls

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
End Namespace
