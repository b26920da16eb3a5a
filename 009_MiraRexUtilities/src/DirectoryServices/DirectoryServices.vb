Imports System.Text
Imports System.Text.RegularExpressions
Imports MiraRex.Utilities.Collections

Namespace DirectoryServices
    ''' <summary>
    ''' Represents one part of an LDAP path.
    ''' </summary>
    Public Class LdapPathPart
        ''' <summary>
        ''' The type of information represented by this part. Must be a RDN (relative
        ''' distinguished name) of the form [a-zA-Z]{2,}
        ''' </summary>
        Private myKind As String

        ''' <summary>
        ''' The actual information represented by this part. Must be escaped for LDAP
        ''' before passing in this property.
        ''' </summary>
        Private myValue As String

        ''' <summary>
        ''' Contains the regular expression which defines the acceptable values for 
        ''' the <see cref="Kind">kind</see> values.
        ''' </summary>
        Private Shared MyKindRegEx As New Regex("^[a-zA-Z]{2,}$")

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        Public Sub New()
            ' A new part starts empty even though the setters never accept empty values. Parse
            ' sets both properties before returning.
            myKind = String.Empty
            myValue = String.Empty
        End Sub

        ''' <summary>
        ''' The type of information represented by this part. Must be a RDN (relative
        ''' distinguished name) of the form [a-zA-Z]{2,}.
        ''' </summary>
        Public Property Kind() As String
            Get
                Return myKind
            End Get
            Set(ByVal value As String)
                If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("Kind")
                If MyKindRegEx.IsMatch(value) = False Then Throw New PropertyValueException("Kind must consist of two or more ASCII letters.", "Kind")
                myKind = value
            End Set
        End Property

        ''' <summary>
        ''' The actual information represented by this part. Must be escaped for LDAP
        ''' before passing in this property.
        ''' </summary>
        Public Property Value() As String
            Get
                Return myValue
            End Get
            Set(ByVal value As String)
                If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("Value")
                myValue = value
            End Set
        End Property

        ''' <summary>
        ''' Gets a <see cref="Integer">Integer</see> equivalent of the hexadecimal
        ''' digit represented by a <see cref="Char">Char</see>.
        ''' </summary>
        ''' <param name="ch">The character to parse.</param>
        ''' <returns>An <see cref="Integer">Integer</see> between 0 and 15
        ''' (or -1 for invalid hex digit characters).</returns>
        Private Shared Function GetHexValue(ByVal ch As Char) As Integer
            If ch >= "0" AndAlso ch <= "9" Then
                Return Int32.Parse(ch)
            ElseIf ch >= "a" AndAlso ch <= "f" Then
                ' For example, "c" gives 99 - 97 + 10 = 12.
                Return AscW(ch) - AscW("a"c) + 10
            ElseIf ch >= "A" AndAlso ch <= "F" Then
                Return AscW(ch) - AscW("A"c) + 10
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Parses a <see cref="LdapPathPart">LDAP path part</see>
        ''' </summary>
        ''' <param name="reader">The <see cref="Compiler.StringReader">StringReader</see> containing the LDAP path to be parsed.</param>
        ''' <returns>The parsed LDAP path part.</returns>
        Public Shared Function Parse(ByVal reader As Compiler.StringReader) As LdapPathPart
            Dim kindBuilder As StringBuilder
            Dim valueBuilder As StringBuilder
            Dim part As LdapPathPart

            If reader Is Nothing Then Throw New ArgumentNullException("reader")
            kindBuilder = New StringBuilder

            ' AndAlso binds tighter than OrElse, so this reads ASCII letters a to z and A to Z as
            ' the kind.
            While Not (reader.CurrentChar < "a" OrElse reader.CurrentChar > "z") OrElse reader.CurrentChar >= "A" AndAlso Not reader.CurrentChar > "Z"
                kindBuilder.Append(reader.CurrentChar)
                reader.NextChar()
            End While

            ' The kind must be followed directly by "=", so a space there fails. A single-letter
            ' kind passes here but is rejected when the Kind setter is called below.
            If kindBuilder.Length = 0 OrElse reader.CurrentChar <> "="c Then Throw New ArgumentException("LDAP-Teile müssen die Form RDN=Wert haben")

            reader.NextChar()
            valueBuilder = New StringBuilder

            ' The value ends at the end of input or at an unescaped comma. An escaped comma is
            ' handled by the branch below.
            While reader.CurrentChar <> ControlChars.NullChar AndAlso reader.CurrentChar <> ","c
                If reader.CurrentChar <> "\"c Then
                    valueBuilder.Append(reader.CurrentChar)
                    reader.NextChar()
                Else
                    Dim digit1 As Integer
                    Dim digit2 As Integer

                    ' A backslash followed by two hex digits gives that character code, so "\2C"
                    ' becomes 2 * 16 + 12 = 44, a comma. A backslash followed by a non-hex
                    ' character keeps that character. A hex digit followed by a non-hex character
                    ' is an error, so an escaped a to f must be written as two digits.
                    reader.NextChar()
                    digit1 = GetHexValue(reader.CurrentChar)

                    If digit1 < 0 Then
                        If reader.CurrentChar = ControlChars.NullChar Then
                            Throw New ArgumentException("Auf \ müssen ein Zeichen oder genau zwei Hex-Ziffern folgen.")
                        End If

                        valueBuilder.Append(reader.CurrentChar)
                        reader.NextChar()
                    Else
                        reader.NextChar()
                        digit2 = GetHexValue(reader.CurrentChar)

                        If digit2 < 0 Then Throw New ArgumentException("Auf \ müssen ein Zeichen oder genau zwei Hex-Ziffern folgen.")

                        reader.NextChar()
                        valueBuilder.Append(ChrW(digit1 * 16 + digit2))
                    End If
                End If
            End While

            part = New LdapPathPart()
            part.Kind = kindBuilder.ToString
            ' An empty value, as in "CN=", makes the Value setter throw.
            part.Value = valueBuilder.ToString

            Return part
        End Function
    End Class

    ''' <summary>
    ''' Represents an LDAP path.
    ''' </summary>
    Public Class LdapPathPartCollection
        Inherits UniqueReferenceItemsCollection(Of LdapPathPart)

        ''' <summary>
        ''' Parses an LDAP path into its <see cref="LdapPathPart">parts</see>.
        ''' </summary>
        ''' <param name="path">The LDAP path.</param>
        ''' <returns>The parts of the path.</returns>
        Public Shared Function Parse(ByVal path As String) As LdapPathPartCollection
            Dim reader As Compiler.StringReader
            Dim result As LdapPathPartCollection

            If String.IsNullOrEmpty(path) Then Throw New ArgumentNullException("path")
            reader = New Compiler.StringReader(path)
            result = New LdapPathPartCollection

            ' Parts are separated by commas and each comma is skipped. A space after a comma is
            ' not a letter, so "CN=a, OU=b" fails in LdapPathPart.Parse.
            While reader.CurrentChar <> ControlChars.NullChar
                result.Add(LdapPathPart.Parse(reader))

                If reader.CurrentChar = ","c Then
                    reader.NextChar()
                End If
            End While

            Return result
        End Function
    End Class

End Namespace
