' Describes a string column that stores encrypted text, while its length and character rules apply
' to the decrypted text. The constructors size the base string field by the encrypter's maximum
' encrypted length. SetValues keeps the decrypted bounds and the encrypter separately. Validation
' decrypts the stored value and checks its length. It then classifies each character by the same
' rules used in CharacterType and IsInCharacterTypes, and builds German messages through
' CharacterTypesText. The setters keep allowed and demanded character types consistent, and the
' rich-type conversion encrypts and decrypts through the same encrypter.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Text

Imports MiraRex.ApplicationCreator.Tables
Imports MiraRex.Configuration
Imports MiraRex.Utilities

Namespace FieldTypes
    Partial Public Class EncryptedStringField
        Inherits StringField
        Implements IDataGateRichTyped(Of String, String)

        ''' <summary>
        ''' All checks run before any field is assigned, so a rejected call leaves all three fields
        ''' unchanged; zero is a valid length, and equal bounds mean an exact length.
        ''' </summary>
        Private Sub SetValues(minLength As Integer, maxLength As Integer, encrypter As IStringEncrypter)
            If minLength < 0 Then
                Throw New ArgumentOutOfRangeException("minLength", "minLength must not be negative.")
            End If
            If maxLength < 0 Then
                Throw New ArgumentOutOfRangeException("maxLength", "maxLength must not be negative.")
            End If
            If minLength > maxLength Then
                Throw New ArgumentException("minLength must not be greater than maxLength.")
            End If
            If encrypter Is Nothing Then
                Throw New ArgumentNullException("encrypter")
            End If
            myMinDecryptedLength = minLength
            myMaxDecryptedLength = maxLength
            myEncrypter = encrypter
        End Sub

        ''' <summary>
        ''' Each group adds a ", "-prefixed fragment and Substring(2) drops the first separator, so
        ''' Digit with both ASCII letter cases gives "Ziffern, Buchstaben a - z oder A - Z". The
        ''' combined letter text is chosen only when every bit of that mask is set; otherwise the
        ''' lowercase fragment is tried before the uppercase one.
        ''' </summary>
        Private Function CharacterTypesText(types As CharacterTypes) As String
            Dim builder As New StringBuilder()
            If (types And CharacterTypes.Blank) <> 0 Then
                builder.Append(", Leerschritte")
            End If
            If (types And CharacterTypes.Digit) <> 0 Then
                builder.Append(", Ziffern")
            End If
            If (types And CharacterTypes.AsciiLetter) = CharacterTypes.AsciiLetter Then
                builder.Append(", Buchstaben a - z oder A - Z")
            ElseIf (types And CharacterTypes.LowercaseAsciiLetter) <> 0 Then
                builder.Append(", Kleinbuchstaben a - z")
            ElseIf (types And CharacterTypes.UppercaseAsciiLetter) <> 0 Then
                builder.Append(", Grossbuchstaben A - Z")
            End If
            If (types And CharacterTypes.CultureLetter) = CharacterTypes.CultureLetter Then
                builder.Append(", nationale Sonderzeichen (z. B. Umlaute)")
            ElseIf (types And CharacterTypes.LowercaseCultureLetter) <> 0 Then
                builder.Append(", kleingeschriebene nationale Sonderzeichen (z. B. Umlaute)")
            ElseIf (types And CharacterTypes.UppercaseCultureLetter) <> 0 Then
                builder.Append(", grossgeschriebene nationale Sonderzeichen (z. B. Umlaute)")
            End If
            If (types And CharacterTypes.SpecialCharacter) <> 0 Then
                builder.Append(", Sonderzeichen")
            End If
            ' With no matching flag the builder is empty, and Substring(2) would throw on it.
            If builder.Length = 0 Then
                Return String.Empty
            Else
                Return builder.ToString().Substring(2)
            End If
        End Function

        ''' <summary>
        ''' Returns the specific flag alone. The ASCII ranges are tested before IsLower/IsUpper, so
        ''' the culture flags are only ever set for non-ASCII letters.
        ''' </summary>
        Private Function CharacterType(ch As Char) As CharacterTypes
            If ch = " "c Then
                Return CharacterTypes.Blank
            ElseIf Char.IsDigit(ch) Then
                Return CharacterTypes.Digit
            ElseIf Asc(ch) >= 97 And Asc(ch) <= 122 Then
                Return CharacterTypes.LowercaseAsciiLetter
            ElseIf Asc(ch) >= 65 And Asc(ch) <= 90 Then
                Return CharacterTypes.UppercaseAsciiLetter
            ElseIf Char.IsLower(ch) Then
                Return CharacterTypes.LowercaseCultureLetter
            ElseIf Char.IsUpper(ch) Then
                Return CharacterTypes.UppercaseCultureLetter
            Else
                Return CharacterTypes.SpecialCharacter
            End If
        End Function

        ''' <summary>
        ''' Uses the same branch order as CharacterType, so the result equals testing types against
        ''' the single flag CharacterType returns; both must change together or the allowed check
        ''' and the demanded check will classify a character differently.
        ''' </summary>
        Private Function IsInCharacterTypes(ch As Char, types As CharacterTypes) As Boolean
            If ch = " "c Then
                Return (types And CharacterTypes.Blank) <> 0
            ElseIf Char.IsDigit(ch) Then
                Return (types And CharacterTypes.Digit) <> 0
            ElseIf Asc(ch) >= 97 And Asc(ch) <= 122 Then
                Return (types And CharacterTypes.LowercaseAsciiLetter) <> 0
            ElseIf Asc(ch) >= 65 And Asc(ch) <= 90 Then
                Return (types And CharacterTypes.UppercaseAsciiLetter) <> 0
            ElseIf Char.IsLower(ch) Then
                Return (types And CharacterTypes.LowercaseCultureLetter) <> 0
            ElseIf Char.IsUpper(ch) Then
                Return (types And CharacterTypes.UppercaseCultureLetter) <> 0
            Else
                Return (types And CharacterTypes.SpecialCharacter) <> 0
            End If
        End Function

        ''' <summary>
        ''' The base field gets minLength as stored minimum but the encrypter's maximum encrypted
        ''' length as stored maximum, since the column holds ciphertext; every character type is
        ''' allowed and none is demanded until the properties change them.
        ''' </summary>
        Public Sub New(name As String, isNullable As Boolean, minLength As Integer, maxLength As Integer, encrypter As IStringEncrypter)
            MyBase.New(name, isNullable, minLength, encrypter.MaxEncryptedLength(maxLength))
            myAllowedCharacterTypes = CharacterTypes.All
            myDemandedCharacterTypes = CharacterTypes.None
            SetValues(minLength, maxLength, encrypter)
        End Sub

        ''' <summary>
        ''' Same as the other constructor, with a default value passed on to the base field.
        ''' </summary>
        Public Sub New(name As String, isNullable As Boolean, minLength As Integer, maxLength As Integer, defaultValue As String, encrypter As IStringEncrypter)
            MyBase.New(name, isNullable, minLength, encrypter.MaxEncryptedLength(maxLength), defaultValue)
            myAllowedCharacterTypes = CharacterTypes.All
            myDemandedCharacterTypes = CharacterTypes.None
            SetValues(minLength, maxLength, encrypter)
        End Sub

        Public ReadOnly Property Encrypter As IStringEncrypter
            Get
                Return myEncrypter
            End Get
        End Property

        Public Property CheckWindowsPassword As Boolean
            Get
                Return myCheckWindowsPassword
            End Get
            Set(value As Boolean)
                myCheckWindowsPassword = value
            End Set
        End Property

        Public ReadOnly Property MinDecryptedLength As Integer
            Get
                Return myMinDecryptedLength
            End Get
        End Property

        Public ReadOnly Property MaxDecryptedLength As Integer
            Get
                Return myMaxDecryptedLength
            End Get
        End Property

        Public Property AllowedCharacterTypes As CharacterTypes
            Get
                Return myAllowedCharacterTypes
            End Get
            Set(value As CharacterTypes)
                ' Zero would allow no group at all and so reject every non-empty value.
                If value = 0 Then
                    Throw New ArgumentException("AllowedCharacterSets cannot be set to None.", "AllowedCharacterSets")
                End If
                myAllowedCharacterTypes = value
                ' Dropping demanded flags that are no longer allowed keeps demanded a subset of
                ' allowed; for example allowed Digit with demanded Digit Or Blank leaves demanded
                ' Digit.
                myDemandedCharacterTypes = myDemandedCharacterTypes And myAllowedCharacterTypes
            End Set
        End Property

        Public Property DemandedCharacterTypes As CharacterTypes
            Get
                Return myDemandedCharacterTypes
            End Get
            Set(value As CharacterTypes)
                myDemandedCharacterTypes = value
                ' Widening allowed keeps the same subset rule, so the order of assignment matters:
                ' setting demanded can enlarge allowed, while setting allowed afterwards can
                ' remove demanded flags.
                myAllowedCharacterTypes = myAllowedCharacterTypes Or myDemandedCharacterTypes
            End Set
        End Property

        Public Function Encrypt(unencryptedValue As String) As String
            Return myEncrypter.Encrypt(unencryptedValue)
        End Function

        Public Function Decrypt(encryptedValue As String) As String
            Return myEncrypter.Decrypt(encryptedValue)
        End Function

        ''' <summary>
        ''' Returns an empty string when the value passes, otherwise a German message; the value is
        ''' the stored encrypted text, decrypted here before the length and character checks.
        ''' </summary>
        Public Overrides Function GetValueErrorMessage(value As Object) As String
            ' Starts at zero and gains one flag per character, so after the loop it holds every
            ' group actually present.
            Dim foundCharacterTypes As CharacterTypes
            If Convert.IsDBNull(value) And Not IsNullable Then
                Return "Das Feld " & FriendlyName & " muss ausgefüllt werden."
            End If
            If Not Convert.IsDBNull(value) Then
                Dim encryptedValue As String = DirectCast(value, String)
                ' These single-character values are not ciphertext. Each one selects a dedicated
                ' message: the two password entries differ, the current Windows password is
                ' required, or the text is too similar to the Windows password.
                If encryptedValue = "#" Then
                    Return String.Format("Bitte geben Sie das Kennwort im Feld {0} zwei Mal exakt identisch ein.", FriendlyName)
                End If
                If encryptedValue = "W" Then
                    Return String.Format("Für die Bestätigung der Änderung des Feldes {0} müssen Sie Ihr derzeitiges Windows-Kennwort angeben.", FriendlyName)
                End If
                If encryptedValue = "S" Then
                    Return String.Format("Das Windows-Kennwort ist dem eingegebenen Text im Feld {0} zu ähnlich. Bitte geben Sie etwas Anderes ein.", FriendlyName)
                End If
                ' An empty string on a nullable field passes before decryption, matching
                ' ConvertToPoor, which stores empty input as empty text without encrypting it.
                If IsNullable AndAlso String.IsNullOrEmpty(encryptedValue) Then
                    Return String.Empty
                End If
                Dim decryptedValue As String = myEncrypter.Decrypt(encryptedValue)
                ' Bounds apply to the decrypted text: with minimum 8 and maximum 8 the message
                ' asks for exactly 8 characters, and with 6 and 20 for a length between 6 and 20.
                ' A nullable field adds that it may also stay empty.
                If decryptedValue.Length < myMinDecryptedLength Or decryptedValue.Length > myMaxDecryptedLength Then
                    Dim emptyAllowedText As String
                    If IsNullable Then
                        emptyAllowedText = "frei bleiben oder "
                    Else
                        emptyAllowedText = String.Empty
                    End If
                    If myMinDecryptedLength = myMaxDecryptedLength Then
                        Return String.Format("Das Feld {0} muss {1}genau {2:N0} Zeichen lang sein.", FriendlyName, emptyAllowedText, myMinDecryptedLength)
                    End If
                    Return String.Format("Das Feld {0} muss {1}zwischen {2:N0} und {3:N0} Zeichen lang sein.", FriendlyName, emptyAllowedText, myMinDecryptedLength, myMaxDecryptedLength)
                End If
                ' The first character outside the allowed groups ends the check with a message
                ' listing all allowed groups, so later characters are not examined.
                For index As Integer = 0 To decryptedValue.Length - 1
                    Dim ch As Char = decryptedValue(index)
                    If Not IsInCharacterTypes(ch, myAllowedCharacterTypes) Then
                        Return String.Format("Das Feld {0} darf nur Zeichen aus folgenden Gruppen enthalten: {1}.", FriendlyName, CharacterTypesText(myAllowedCharacterTypes))
                    End If
                    foundCharacterTypes = foundCharacterTypes Or CharacterType(ch)
                Next
                ' Every demanded flag must have been found; a demanded union of both letter cases
                ' is met by a letter of either case. Example: demanded Digit Or
                ' UppercaseAsciiLetter with input "abc1" finds Digit and LowercaseAsciiLetter;
                ' UppercaseAsciiLetter is missing, so the value fails.
                If (myDemandedCharacterTypes And CharacterTypes.AsciiLetter) = CharacterTypes.AsciiLetter AndAlso (foundCharacterTypes And CharacterTypes.AsciiLetter) <> 0 Then
                    foundCharacterTypes = foundCharacterTypes Or CharacterTypes.AsciiLetter
                End If
                If (myDemandedCharacterTypes And CharacterTypes.CultureLetter) = CharacterTypes.CultureLetter AndAlso (foundCharacterTypes And CharacterTypes.CultureLetter) <> 0 Then
                    foundCharacterTypes = foundCharacterTypes Or CharacterTypes.CultureLetter
                End If
                If (myDemandedCharacterTypes And foundCharacterTypes) <> myDemandedCharacterTypes Then
                    Return String.Format("Das Feld {0} muss mindestens ein Zeichen aus jeder der folgenden Gruppen enthalten: {1}.", FriendlyName, CharacterTypesText(myDemandedCharacterTypes))
                End If
            End If
            Return String.Empty
        End Function

        Public Property FormatDecrypted As Boolean
            Get
                Return myFormatDecrypted
            End Get
            Set(value As Boolean)
                myFormatDecrypted = value
            End Set
        End Property

        ''' <summary>
        ''' Null or DBNull give an empty string; otherwise the stored ciphertext is shown unless
        ''' FormatDecrypted is set, in which case the decrypted text is returned.
        ''' </summary>
        Public Overrides Function FormatValue(transaction As IDbTransaction, ignoreArbitraryRestrictions As Boolean, value As Object) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then
                Return String.Empty
            Else
                Dim encryptedValue As String = DirectCast(value, String)
                If myFormatDecrypted Then
                    Return Decrypt(encryptedValue)
                Else
                    Return encryptedValue
                End If
            End If
        End Function

        Public Property SimilarityChecker As IStringSimilarityChecker
            Get
                Return mySimilarityChecker
            End Get
            Set(value As IStringSimilarityChecker)
                mySimilarityChecker = value
            End Set
        End Property

        ''' <summary>
        ''' The rich type is plain String: the rich value is the decrypted text and the poor value
        ''' the ciphertext, as the two conversion methods show.
        ''' </summary>
        Protected Default Overrides ReadOnly Property DataGateRichTypeFullName(nullable As Boolean) As String
            Get
                Return "System.String"
            End Get
        End Property

        ''' <summary>
        ''' Null or empty maps to an empty string instead of an encrypted empty value, so an empty
        ''' rich value stays empty in storage.
        ''' </summary>
        Public Function ConvertToPoor(value As String) As String Implements IDataGateRichTyped(Of String, String).ConvertToPoor
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            Else
                Return Encrypt(value)
            End If
        End Function

        ''' <summary>
        ''' Mirrors ConvertToPoor: empty stored text comes back empty without calling the encrypter.
        ''' </summary>
        Public Function ConvertToRich(value As String) As String Implements IDataGateRichTyped(Of String, String).ConvertToRich
            If String.IsNullOrEmpty(value) Then
                Return String.Empty
            Else
                Return Decrypt(value)
            End If
        End Function

        ''' <summary>
        ''' The base text is extended with the decrypted bounds, formatted with the invariant
        ''' culture so the number grouping does not depend on the machine that generates the code.
        ''' </summary>
        Public Overrides Function DataGateGetFieldPropertyXmlCommentText(namedObjectToUse As INamedObject) As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "{0} Unencryped value minimal length {1:N0}, maximal length {2:N0}.", MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse), MinDecryptedLength, MaxDecryptedLength)
        End Function

        Public Overrides ReadOnly Property SupportsMinMaxComputations As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' The empty override means no supplemental fields are created for this field.
        ''' </summary>
        Public Overrides Sub AutoCreateSupplementalFields(args As AutoCreateSupplementalFieldsArgs)
        End Sub
    End Class
End Namespace
