' Escapes names for LDAP search filters, checks the current Windows user's password against the
' domain directory, checks the form of SMTP addresses and reads an account's mail attribute. Both
' directory lookups pass the account name through GetLdapForm before putting it into a
' "(samAccountName=...)" filter. GetSmtpAddress accepts a mail value only if it passes
' IsValidSmtpMailAddress. Any failure in the password check becomes False, while the address
' lookup throws EmailAddressNotFoundException when it finds nothing usable.
Option Strict On
Option Explicit On
#Region "Imports"
Imports System.Globalization
Imports System.Text
Imports System.DirectoryServices
Imports System.Text.RegularExpressions
#End Region

Public Module DirectoryServices

    ''' <summary>
    ''' Replaces each of *, (, ), \, / and NUL with a backslash and its two-digit hex code so the name
    ''' is not read as filter syntax; "a*b" becomes "a\2ab". Nothing returns an empty string.
    ''' </summary>
    Public Function GetLdapForm(ByVal name As String) As String
        If name Is Nothing Then Return String.Empty
        Dim Str As New StringBuilder
        For Each c As Char In name
            If c = ChrW(0) OrElse ("*()\/".IndexOf(c) >= 0) Then
                Str.Append("\"c).Append(AscW(c).ToString("x2", CultureInfo.InvariantCulture))
            Else
                Str.Append(c)
            End If
        Next c
        Return Str.ToString
    End Function

    ''' <summary>
    ''' The suppression covers the catch-all below: a null USERDNSDOMAIN, an unreachable directory
    ''' or a rejected bind all end in False.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
    Public Function IsCurrentUserWindowsPasswordCorrect(ByVal password As String) As Boolean
        If String.IsNullOrEmpty(password) Then Return False
        Try
            My.User.InitializeWithWindowsUser()
            Dim userName As String = System.Threading.Thread.CurrentPrincipal.Identity.Name
            ' Without a backslash IndexOf gives -1, so Substring(0) keeps the whole name.
            Dim index As Integer = userName.IndexOf("\"c)
            Dim samAccountName As String = userName.Substring(index + 1)
            Dim pfad As String = String.Format(CultureInfo.InvariantCulture, "LDAP://DC={0}", _
                System.Environment.GetEnvironmentVariable("USERDNSDOMAIN").Replace(".", ",DC="))
            ' The bind with the given name and password happens when the search runs, so a wrong
            ' password throws there and the catch returns False.
            Using de As New DirectoryEntry(pfad, userName, password)
                Using src As New DirectorySearcher(de, String.Format(CultureInfo.InvariantCulture, "(samAccountName={0})", GetLdapForm(samAccountName)))
                    Return (src.FindOne IsNot Nothing)
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Accepts a local part of word characters, hyphens and dots, then either a bracketed first
    ''' three IPv4 octets or dotted labels, then two or more letters or one to three digits, and an
    ''' optional closing bracket.
    ''' </summary>
    Private Const emailAddressExp As String = "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,}|[0-9]{1,3})(\]?)$"

    Public Function IsValidSmtpMailAddress(ByVal address As String) As Boolean
        If String.IsNullOrEmpty(address) Then Return False
        Return Regex.IsMatch(address, emailAddressExp)
    End Function

    ''' <summary>
    ''' Returns the first mail value of the matching account that passes IsValidSmtpMailAddress, and
    ''' throws EmailAddressNotFoundException if no account matches or no value qualifies.
    ''' </summary>
    Public Function GetSmtpAddress(ByVal samAccountName As String, ByVal searchRootPath As String, ByVal queryUserName As String, ByVal queryPassword As String) As String
        If String.IsNullOrEmpty(samAccountName) Then Throw New ArgumentNullException(NameOf(samAccountName))
        ' An empty password is allowed here, but it makes the entry below drop both credentials.
        If queryPassword Is Nothing AndAlso Not String.IsNullOrEmpty(queryUserName) Then Throw New ArgumentException("If queryUserName is passed, queryPassword must not be Nothing.")
        Dim fullUserName As String
        Dim index As Integer = samAccountName.IndexOf("\"c)

        If index < 0 Then
            fullUserName = samAccountName
        Else
            fullUserName = samAccountName.Substring(index + 1)
        End If

        Dim query As String = String.Format(CultureInfo.InvariantCulture, "(SAMAccountName={0})", GetLdapForm(fullUserName))

        ' Credentials are used only when both are non-empty; otherwise the entry is built from the
        ' path alone.
        Using entry As DirectoryEntry = If(String.IsNullOrEmpty(queryUserName) OrElse String.IsNullOrEmpty(queryPassword),
                              New DirectoryEntry(searchRootPath),
                              New DirectoryEntry(searchRootPath, queryUserName, queryPassword, AuthenticationTypes.Secure)
             )

            ' Loading only the mail attribute limits what FindOne returns.
            Using searcher As New DirectorySearcher(entry, query, New String() {"mail"})
                Dim result As SearchResult = searcher.FindOne
                If result Is Nothing Then Throw New EmailAddressNotFoundException(String.Format(CultureInfo.CurrentCulture(), _
                                                                                              "Directory query {0} for attribute {1} returned no match.", _
                                                                                              query, "mail"))
                ' The mail property can hold several values; values that are not strings are
                ' skipped.
                For Each address As Object In result.Properties("mail")
                    Dim v As String = TryCast(address, String)
                    If v IsNot Nothing AndAlso IsValidSmtpMailAddress(v) Then Return v
                Next
                Throw New EmailAddressNotFoundException(String.Format(CultureInfo.CurrentCulture(), _
                                                                       "The directory query {0} for attribute {1} returned a result, but no SMTP mail address.", _
                                                                       query, "mail"))
            End Using

        End Using
    End Function

    ''' <summary>
    ''' Passes Nothing for the search root and credentials, so the entry is built from a null path
    ''' without credentials.
    ''' </summary>
    Public Function GetSmtpAddress(ByVal samAccountName As String) As String
        Return GetSmtpAddress(samAccountName, Nothing, Nothing, Nothing)
    End Function

End Module
