' Helpers that turn arbitrary text into a usable file name and make sure a file name carries a
' given extension.
Imports System.IO

Public Module Path
    Public Function CleanFileName(ByVal fileName As String) As String
        Dim myFileName As String = fileName
        ' Each invalid character is replaced by an underscore before trimming, so "a/b " becomes
        ' "a_b".
        For Each invalidFileNameChar As Char In System.IO.Path.GetInvalidFileNameChars()
            myFileName = myFileName.Replace(CStr(invalidFileNameChar), "_")
        Next invalidFileNameChar

        Return myFileName.Trim()
    End Function

    Public Function SupplementFileNameWithExtension(ByVal fileName As String, ByVal extension As String) As String
        If fileName Is Nothing Then Throw New ArgumentNullException("fileName")
        If extension Is Nothing Then Throw New ArgumentNullException("extension")
        Dim myExtension As String = extension
        ' Leading asterisks and dots are stripped, so patterns such as "*.txt" and ".txt" both
        ' reduce to "txt".
        Do While myExtension.StartsWith("*", StringComparison.Ordinal) OrElse myExtension.StartsWith(".", StringComparison.Ordinal)
            myExtension = myExtension.Substring(1)
        Loop
        ' The check ignores case, so "notes.TXT" is kept as it is, and an extension made only of *
        ' or . leaves the name unchanged.
        If myExtension.Length = 0 OrElse fileName.EndsWith(myExtension, StringComparison.CurrentCultureIgnoreCase) Then
            Return fileName
        Else : Return fileName & "." & myExtension
        End If
    End Function
End Module
