Imports System.DirectoryServices
Imports System.Globalization
Imports System.Net.Mail
Imports System.Text

Namespace DirectoryServices
    ''' <summary>
    ''' Contains various helper methods for working with Active Directory data.
    ''' </summary>
    Public Module Helpers
        ''' <summary>
        ''' Takes a string and encodes it into escaped LDAP form. This
        ''' can be useful for parts of a DN if they can contain weird
        ''' characters.
        ''' </summary>
        ''' <param name="name">The string to escape. If this is Nothing
        ''' an empty string is returned.</param>
        ''' <returns>The escaped string.</returns>
        ''' <remarks><code>
        '''Dim user As DirectoryEntry = SearchRoot.Children.Find("CN=" &amp; Helpers.GetLdapForm(FullName))
        ''' </code></remarks>
        Public Function GetLdapForm(ByVal name As String) As String
            Dim result As StringBuilder
            Const safe As String = " abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789"

            ' Nothing is treated like an empty name.
            If name Is Nothing Then
                Return String.Empty
            End If

            result = New StringBuilder()

            For index As Integer = 0 To name.Length - 1
                Dim c As Char = name.Chars(index)

                ' Everything except space, ASCII letters and digits becomes a backslash plus its
                ' hex code, so "a,b" becomes "a\2Cb".
                If Char.IsControl(c) OrElse safe.IndexOf(c) < 0 Then
                    result.Append("\"c)
                    result.Append(AscW(c).ToString("X2"))
                Else
                    result.Append(c)
                End If
            Next

            Return result.ToString()
        End Function

        ''' <summary>
        ''' Converts a <see cref="String">String</see> to LDAP protocol format so that
        ''' it can be used in a query.
        ''' </summary>
        ''' <param name="value">The string value to convert.</param>
        ''' <returns>The value in a form which allows it to be used as a query
        ''' template value.</returns>
        Public Function GetLdapFormForSearch(ByVal value As String) As String
            Dim builder As StringBuilder
            ' Nothing gives an empty string.
            If value Is Nothing Then Return String.Empty
            builder = New StringBuilder

            For Each toAppend As Char In value
                ' Only control characters and * ( ) \ / are escaped for the filter, so "a*b"
                ' becomes "a\2Ab". Every other character passes through unchanged.
                If Char.IsControl(toAppend) OrElse "*()\/".Contains(toAppend) Then
                    builder.Append("\"c)
                    builder.Append(Asc(toAppend).ToString("X2"))
                Else
                    builder.Append(toAppend)
                End If
            Next

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Checks whether a password is correct for the current Windows user.
        ''' </summary>
        ''' <param name="password">The password to check.</param>
        ''' <returns><c>true</c> if the password (not hashed) is the same as the
        ''' current Windows user’s; otherwise <c>false</c>. If no current Windows
        ''' user exists, <c>false</c> is returned.</returns>
        <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
        Public Function IsCurrentUserWindowsPasswordCorrect(ByVal password As String) As Boolean
            ' An empty password would make the bind fall back to the logon session, so it never
            ' counts as correct.
            If String.IsNullOrEmpty(password) Then Return False
            Try
                ' This sets My.User from the Windows identity of the process before the principal
                ' name is read.
                My.User.InitializeWithWindowsUser()

                Dim userIdentity As String = Threading.Thread.CurrentPrincipal.Identity.Name
                Dim idx As Integer = userIdentity.IndexOf("\"c)
                ' A name without a backslash gives an index of -1, so Substring(0) keeps the whole
                ' name.
                Dim userName As String = userIdentity.Substring(idx + 1)

                Using de As New DirectoryEntry(String.Format(CultureInfo.InvariantCulture, "LDAP://DC={0}", _
                Environment.GetEnvironmentVariable("USERDNSDOMAIN").Replace(".", ",DC=")), userIdentity, password)

                    Using searcher As New DirectorySearcher(de, _
                            String.Format(CultureInfo.InvariantCulture, "(samAccountName={0})", Helpers.GetLdapForm(userName)))

                        ' The bind with the given password happens when FindOne runs. A wrong
                        ' password raises an exception there, which becomes False.
                        Return (Not searcher.FindOne Is Nothing)
                    End Using
                End Using
            Catch ex As Exception
                ' Every failure gives False, including a machine outside a domain, so False does
                ' not distinguish a wrong password from a failed lookup.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Checks whether the specified e-mail address denotes a valid SMTP address.
        ''' </summary>
        ''' <param name="address">The e-mail address to test.</param>
        ''' <returns><c>True</c> if the e-mail address is a valid SMTP address; otherwise <c>False</c>.</returns>
        ''' <remarks>This query is based on a comment at 
        ''' <a href="http://msdn2.microsoft.com/en-US/library/bb682876(VS.80).aspx">Exchange
        ''' Client Access Server SPN Registration</a> and on the descriptions of a 
        ''' domain names, DNS names, hosts and IP addresses in
        ''' <a href="http://www.isi.edu/in-notes/rfc1034.txt">RFC 1034</a> and
        ''' <a href="http://www.isi.edu/in-notes/rfc1123.txt">RFC 1123</a>.</remarks>
        Public Function IsValidSmtpMailAddress(ByVal address As String) As Boolean
            Dim asMailAddress As MailAddress

            ' Nothing and empty are rejected without building a MailAddress.
            If String.IsNullOrEmpty(address) Then Return False

            Try
                ' MailAddress throws FormatException for text it cannot parse. This is caught
                ' below.
                asMailAddress = New MailAddress(address)

                ' The host needs at least one character, a dot, and at least one more character.
                ' "host" fails and "a.b" passes.
                If Not asMailAddress.Host Like "?*.?*" Then
                    Return False
                ElseIf asMailAddress.Host.Contains("..") Then
                    Return False
                Else
                    Return asMailAddress.Address = address
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Gets the SMTP address from Active Directory for the specified login name.
        ''' </summary>
        ''' <param name="samAccountName">The name of the account whose email address to return.</param>
        ''' <param name="searchRootPath">The Active Directory path to use as the start folder for the search.</param>
        ''' <param name="queryUserName">If a user name is entered, the query is run using this userName and 
        ''' <paramref name="queryPassword" />; otherwise the logged on user’s data is used.</param>
        ''' <param name="queryPassword">The password. If <paramref name="queryUserName" /> is
        ''' entered, this parameter must not be <see langword="Nothing" />.</param>
        ''' <returns>The e-mail address in SMTP format.</returns>
        ''' <exception cref="EmailAddressNotFoundException">The account doesn’t exist or has no 
        ''' e-mail address set.</exception>
        ''' <remarks><note><para>This method can’t handle AD trust properly.</para>
        ''' <para>If you get an exception saying “This command can be invoked only from the base forest 
        ''' of the support forest and the current forest,” append a dot after the server name 
        ''' in the AD path, e.g. “LDAP://server./”</para>
        ''' </note></remarks>
        Public Function GetSmtpAddress( _
        ByVal samAccountName As String, _
        ByVal searchRootPath As String, _
        ByVal queryUserName As String, _
        ByVal queryPassword As String _
        ) As String
            Dim ldapFilter As String
            Dim slashPos As Integer
            Dim userName As String
            Dim root As DirectoryEntry
            Dim searcher As DirectorySearcher
            Dim result As SearchResult

            If String.IsNullOrEmpty(samAccountName) Then Throw New ArgumentNullException("samAccountName")
            ' A user name without a password is rejected here. An empty password falls back to the
            ' process credentials below.
            If queryPassword Is Nothing AndAlso String.IsNullOrEmpty(queryUserName) = False Then Throw New ArgumentException("If queryUserName is passed, queryPassword must not be Nothing.")

            ' A DOMAIN\ prefix is stripped, because SAMAccountName holds only the account part.
            slashPos = samAccountName.IndexOf("\"c)

            If slashPos < 0 Then
                userName = samAccountName
            Else
                userName = samAccountName.Substring(slashPos + 1)
            End If

            ' The user name is escaped so that filter characters cannot change the query. For
            ' example, "user1" gives "(SAMAccountName=user1)".
            ldapFilter = String.Format(CultureInfo.InvariantCulture, "(SAMAccountName={0})", GetLdapFormForSearch(userName))

            ' When either credential is empty, the search uses the account of the running process.
            If String.IsNullOrEmpty(queryUserName) OrElse String.IsNullOrEmpty(queryPassword) Then
                root = New DirectoryEntry(searchRootPath)
            Else
                root = New DirectoryEntry(searchRootPath, queryUserName, queryPassword, AuthenticationTypes.Secure)
            End If

            Try
                ' Only the mail attribute is loaded.
                searcher = New DirectorySearcher(root, ldapFilter, _
                        New String() {"mail"})

                Try
                    result = searcher.FindOne

                    If result Is Nothing Then
                        Throw New EmailAddressNotFoundException( _
                            String.Format(CultureInfo.CurrentCulture, _
                                "Die Active-Directory-Abfrage {0} für das Attribut {1} lieferte keinen Treffer.", _
                                ldapFilter, _
                                "mail"))
                    End If

                    ' The first string value that is a valid SMTP address is returned. Other
                    ' values are skipped.
                    For Each value As Object In result.Properties.Item("mail")
                        Dim valueAsString As String = TryCast(value, String)

                        If Not valueAsString Is Nothing AndAlso IsValidSmtpMailAddress(valueAsString) Then
                            Return valueAsString
                        End If
                    Next

                    Throw New EmailAddressNotFoundException( _
                        String.Format(CultureInfo.CurrentCulture, _
                            "Die Active-Directory-Abfrage {0} für das Attribut {1} lieferte ein Ergebnis, aber keine SMTP-E-Mail-Adresse.", _
                                ldapFilter, _
                                "mail"))
                Finally
                    ' The nested Finally blocks dispose the searcher before the root, on success
                    ' and on every exception.
                    searcher.Dispose()
                End Try
            Finally
                root.Dispose()
            End Try
        End Function

        ''' <summary>
        ''' Gets the SMTP address from Active Directory for the specified login name. The user data is
        ''' queried using the logged-on user’s account.
        ''' </summary>
        ''' <param name="samAccountName">The account’s login name.</param>
        ''' <returns>The SMTP address for the account if found.</returns>
        ''' <exception cref="EmailAddressNotFoundException">The account doesn’t exist or has no 
        ''' e-mail address set.</exception>
        ''' <remarks><note><para>This method can’t handle AD trust properly.</para>
        ''' <para>If you get an exception saying “This command can be invoked only from the base forest 
        ''' of the support forest and the current forest,” append a dot after the server name 
        ''' in the AD path, e.g. “LDAP://server./”</para>
        ''' </note></remarks>
        Public Function GetSmtpAddress(ByVal samAccountName As String) As String
            ' Passing Nothing for the search root and both credentials makes the search run with
            ' the account of the running process.
            Return GetSmtpAddress(samAccountName, Nothing, Nothing, Nothing)
        End Function

    End Module

End Namespace
