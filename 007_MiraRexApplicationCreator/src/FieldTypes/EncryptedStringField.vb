' Describes a text field whose stored value is encrypted text, while the validation rules apply to
' the decrypted text. The constructors size the base column to the encrypter's maximum encrypted
' length and keep the decrypted length bounds separately. GetValueErrorMessage first recognizes
' one-character marker values, then decrypts the value and checks its length, the allowed
' character groups and the demanded character groups, using the bit-flag enum CharacterTypes and
' its helpers. The allowed and demanded settings adjust each other, so where they conflict the
' later assignment wins. Encrypt, Decrypt, FormatValue and the rich-type conversions all delegate
' to the same encrypter.
Imports System.Text
Imports MiraRex.ApplicationCreator.Utilities

Namespace FieldTypes

Public Class EncryptedStringField
  Inherits StringField
  Implements IDataGateRichTyped(Of String, String)


  ''' <summary>
  ''' Bit flags: CharacterType maps each character to exactly one single-bit member; AsciiLetter and
  ''' CultureLetter are unions of both cases, and All sets every bit of the low byte.
  ''' </summary>
  Public Enum CharacterTypes
    None = &H00
    Blank = &H01
    Digit = &H02
    LowercaseAsciiLetter = &H04
    UppercaseAsciiLetter = &H08
    AsciiLetter = LowercaseAsciiLetter Or UppercaseAsciiLetter
    LowercaseCultureLetter = &H10
    UppercaseCultureLetter = &H20
    CultureLetter = LowercaseCultureLetter Or UppercaseCultureLetter
    SpecialCharacter = &H40
    All = &HFF
  End Enum 'CharacterTypes


  Public Sub New(name As String, isNullable As Boolean, minLength As Integer, maxLength As Integer, _
                 encrypter As IStringEncrypter)
    ' The base length limit applies to the stored ciphertext, so it is the encrypter's maximum
    ' encrypted length for maxLength plain characters; the plain bounds are kept by SetValues.
    MyBase.New(name, isNullable, minLength, encrypter.MaxEncryptedLength(maxLength))
    SetValues(minLength, maxLength, encrypter)
  End Sub 'New

  Public Sub New(name As String, isNullable As Boolean, minLength As Integer, maxLength As Integer, _
                 defaultValue As String, encrypter As IStringEncrypter)
    MyBase.New(name, isNullable, minLength, encrypter.MaxEncryptedLength(maxLength), defaultValue)
    SetValues(minLength, maxLength, encrypter)
  End Sub 'New


  ''' <summary>
  ''' Stores the decrypted length bounds and the encrypter, throwing if a bound is negative or min
  ''' exceeds max.
  ''' </summary>
  Private Sub SetValues(minLength As Integer, maxLength As Integer, encrypter As IStringEncrypter)
    If minLength < 0 Then Throw New ArgumentOutOfRangeException("minLength", "minLength must not be negative.")
    If maxLength < 0 Then Throw New ArgumentOutOfRangeException("maxLength", "maxLength must not be negative.")
    If minLength > maxLength Then Throw New ArgumentException("minLength must not be greater than maxLength.")
    If encrypter Is Nothing Then Throw New ArgumentNullException("encrypter")

    myMinDecryptedLength = minLength
    myMaxDecryptedLength = maxLength
    myEncrypter = encrypter
  End Sub 'SetValues


  ''' <summary>
  ''' Builds a German comma-separated list of the groups set in types, naming a letter group once
  ''' when both of its cases are set; for Digit Or LowercaseAsciiLetter it returns "Ziffern,
  ''' Kleinbuchstaben a - z".
  ''' </summary>
  Private Function CharacterTypesText(ByVal types As CharacterTypes) As String
    Dim sb As New StringBuilder()

    If (types And CharacterTypes.Blank) <> CharacterTypes.None Then _
       sb.Append(", Leerschritte")
    If (types And CharacterTypes.Digit) <> CharacterTypes.None Then _
       sb.Append(", Ziffern")
    If (types And CharacterTypes.AsciiLetter) = CharacterTypes.AsciiLetter Then
      sb.Append(", Buchstaben a - z oder A - Z")
    ElseIf (types And CharacterTypes.LowercaseAsciiLetter) <> CharacterTypes.None Then
      sb.Append(", Kleinbuchstaben a - z")
    ElseIf (types And CharacterTypes.UppercaseAsciiLetter) <> CharacterTypes.None Then
      sb.Append(", Grossbuchstaben A - Z")
    End If
    If (types And CharacterTypes.CultureLetter) = CharacterTypes.CultureLetter Then
      sb.Append(", nationale Sonderzeichen (z. B. Umlaute)")
    ElseIf (types And CharacterTypes.LowercaseCultureLetter) <> CharacterTypes.None Then
      sb.Append(", kleingeschriebene nationale Sonderzeichen (z. B. Umlaute)")
    ElseIf (types And CharacterTypes.UppercaseCultureLetter) <> CharacterTypes.None Then
      sb.Append(", grossgeschriebene nationale Sonderzeichen (z. B. Umlaute)")
    End If
    If (types And CharacterTypes.SpecialCharacter) <> CharacterTypes.None Then
      sb.Append(", Sonderzeichen")
    End If

    If sb.Length = 0 Then
      Return String.Empty
    Else
      ' Every part starts with ", ", so dropping the first two characters removes the leading
      ' separator.
      Return sb.ToString().Substring(2)
    End If
  End Function 'CharacterTypesText


  ''' <summary>
  ''' The order of the tests matters: a-z and A-Z are caught before Char.IsLower and Char.IsUpper,
  ''' so 'a' is an ASCII letter and 'ä' a lowercase culture letter. Char.IsDigit also accepts
  ''' Unicode decimal digits beyond 0-9, and anything unmatched counts as a special character.
  ''' </summary>
  Private Function CharacterType(ByVal ch As Char) As CharacterTypes
    If ch = " "c _
    Then
      Return CharacterTypes.Blank
    ElseIf Char.IsDigit(ch) _
    Then
      Return CharacterTypes.Digit
    ElseIf Asc(ch) >= Asc("a"c) And Asc(ch) <= Asc("z"c) _
    Then
      Return CharacterTypes.LowercaseAsciiLetter
    ElseIf Asc(ch) >= Asc("A"c) And Asc(ch) <= Asc("Z"c) _
    Then
      Return CharacterTypes.UppercaseAsciiLetter
    ElseIf Char.IsLower(ch) _
    Then
      Return CharacterTypes.LowercaseCultureLetter
    ElseIf Char.IsUpper(ch) _
    Then
      Return CharacterTypes.UppercaseCultureLetter
    Else
      Return CharacterTypes.SpecialCharacter
    End If
  End Function 'CharacterType


  Private Function IsInCharacterTypes(ByVal ch As Char, ByVal types As CharacterTypes) As Boolean
    ' True when the single flag of ch is among types.
    Return (types And CharacterType(ch)) <> CharacterTypes.None
  End Function 'IsInCharacterTypes


  Public ReadOnly Property Encrypter As IStringEncrypter
    Get
      Return myEncrypter
    End Get
  End Property 'Encrypter


  Public Property CheckWindowsPassword As Boolean
    Get
      Return myCheckWindowsPassword
    End Get
    Set(ByVal value As Boolean)
      myCheckWindowsPassword = value
    End Set
  End Property 'CheckWindowsPassword


  Public ReadOnly Property MinDecryptedLength As Integer
    Get
      Return myMinDecryptedLength
    End Get
  End Property 'MinDecryptedLength


  Public ReadOnly Property MaxDecryptedLength As Integer
    Get
      Return myMaxDecryptedLength
    End Get
  End Property 'MaxDecryptedLength


  Public Property AllowedCharacterTypes As CharacterTypes
    Get
      Return myAllowedCharacterTypes
    End Get
    Set(ByVal value As CharacterTypes)
      ' None would reject every character of any non-empty value, so it is refused.
      If value = CharacterTypes.None _
      Then
        Throw New ArgumentException("AllowedCharacterSets cannot be set to None.", "AllowedCharacterSets")
      End If
      myAllowedCharacterTypes = value
      ' Keeps demanded a subset of allowed by dropping demanded bits that are no longer allowed.
      myDemandedCharacterTypes = myDemandedCharacterTypes And myAllowedCharacterTypes
    End Set
  End Property 'AllowedCharacterTypes


  Public Property DemandedCharacterTypes As CharacterTypes
    Get
      Return myDemandedCharacterTypes
    End Get
    Set(ByVal value As CharacterTypes)
      myDemandedCharacterTypes = value
      ' Widens allowed to include every demanded group, so a demanded group is never disallowed.
      myAllowedCharacterTypes = myAllowedCharacterTypes Or myDemandedCharacterTypes
    End Set
  End Property 'DemandedCharacterTypes


  Public Function Encrypt(ByVal unencryptedValue As String) As String
    Return myEncrypter.Encrypt(unencryptedValue)
  End Function 'Encrypt


  Public Function Decrypt(ByVal encryptedValue As String) As String
    Return myEncrypter.Decrypt(encryptedValue)
  End Function 'Decrypt


  ''' <summary>
  ''' Does not call the base check; it handles DBNull itself and then validates the decrypted text.
  ''' </summary>
  Public Overrides Function GetValueErrorMessage(ByVal value As Object) As String
    If Convert.IsDBNull(value) And Not IsNullable Then
      Return "Das Feld " & FriendlyName & " muss ausgefüllt werden."
    Else
      If Not Convert.IsDBNull(value) Then
        Dim encryptedValue As String = DirectCast(value, String)
        ' These one-character markers are tested on the raw stored value before any decryption,
        ' and each returns its own German message instead of a length or character error.
        If encryptedValue = "#" Then
          Return String.Format("Bitte geben Sie das Kennwort im Feld {0} zwei Mal exakt identisch ein.",
                               FriendlyName)
        ElseIf encryptedValue = "W" Then
          Return String.Format("Für die Bestätigung der Änderung des Feldes {0} müssen Sie Ihr " _
                               & "derzeitiges Windows-Kennwort angeben.", FriendlyName)
        ElseIf encryptedValue = "S" Then
          Return String.Format("Das Windows-Kennwort ist dem eingegebenen Text im Feld {0} zu ähnlich. Bitte " _
                               & "geben Sie etwas Anderes ein.", FriendlyName)
        End If
        ' An empty stored value in a nullable field is accepted without decrypting; in a
        ' non-nullable field it is decrypted and then measured against the minimum length.
        If IsNullable AndAlso encryptedValue.Length = 0 Then Return String.Empty
        Dim value2 As String = myEncrypter.Decrypt(encryptedValue)
        ' The bounds apply to the decrypted text: with min 8 and max 8 the message reads "genau 8
        ' Zeichen", with a "frei bleiben oder " prefix when the field is nullable.
        If value2.Length < myMinDecryptedLength _
           Or value2.Length > myMaxDecryptedLength _
        Then
          Dim text1 As String
          If IsNullable Then
            text1 = "frei bleiben oder "
          Else
            text1 = String.Empty
          End If 'IsNullable
          If myMinDecryptedLength = myMaxDecryptedLength _
          Then
            Return String.Format("Das Feld {0} muss {1}genau {2:N0} Zeichen lang sein.", FriendlyName, text1,
                                 myMinDecryptedLength)
          Else
            Return String.Format("Das Feld {0} muss {1}zwischen {2:N0} und {3:N0} Zeichen lang sein.",
                                 FriendlyName, text1, myMinDecryptedLength, myMaxDecryptedLength)
          End If
        End If
        Dim ch As Char
        Dim chType As CharacterTypes
        ' Stops at the first character outside the allowed groups; otherwise chType collects the
        ' flag of every character seen, for the demanded check below.
        For pos As Integer = 0 To value2.Length - 1
          ch = value2.Chars(pos)
          If IsInCharacterTypes(ch, myAllowedCharacterTypes) = False _
          Then
            Return String.Format("Das Feld {0} darf nur Zeichen aus folgenden Gruppen enthalten: {1}.",
                                 FriendlyName, CharacterTypesText(myAllowedCharacterTypes))
          End If
          chType = chType Or CharacterType(ch)
        Next pos
        ' Every demanded bit must occur in at least one character; a demanded union of both letter
        ' cases is met by a letter of either case.
        If (myDemandedCharacterTypes And CharacterTypes.AsciiLetter) = CharacterTypes.AsciiLetter _
           AndAlso (chType And CharacterTypes.AsciiLetter) <> CharacterTypes.None Then _
          chType = chType Or CharacterTypes.AsciiLetter
        If (myDemandedCharacterTypes And CharacterTypes.CultureLetter) = CharacterTypes.CultureLetter _
           AndAlso (chType And CharacterTypes.CultureLetter) <> CharacterTypes.None Then _
          chType = chType Or CharacterTypes.CultureLetter
        ' Example: demanded is Digit Or AsciiLetter and the decrypted text is "abc1". chType
        ' becomes Digit Or LowercaseAsciiLetter, the union rule above adds UppercaseAsciiLetter,
        ' so all demanded bits are present and the value passes.
        If (myDemandedCharacterTypes And chType) <> myDemandedCharacterTypes _
        Then
          Return String.Format("Das Feld {0} muss mindestens ein Zeichen aus jeder der folgenden Gruppen " _
                               & "enthalten: {1}.",
                               FriendlyName, CharacterTypesText(myDemandedCharacterTypes))
        End If
      End If
      Return String.Empty
    End If
  End Function 'GetValueErrorMessage


  Public Property FormatDecrypted As Boolean
    Get
      Return myFormatDecrypted
    End Get
    Set(ByVal value As Boolean)
      myFormatDecrypted = value
    End Set
  End Property 'FormatDecrypted


  ''' <summary>
  ''' Shows the decrypted text when FormatDecrypted is set and otherwise the stored encrypted text;
  ''' Nothing and DBNull give an empty string.
  ''' </summary>
  Public Overrides Function FormatValue(ByVal transaction As IDbTransaction, ByVal ignoreArbitraryRestrictions _
                                        As Boolean, ByVal value As Object) As String
    If value Is Nothing OrElse Convert.IsDBNull(value) _
    Then
      Return String.Empty
    Else
      Dim text1 As String = DirectCast(value, String)
      If myFormatDecrypted _
      Then
        Return Decrypt(text1)
      Else
        Return text1
      End If
    End If
  End Function 'FormatValue


  Public Property SimilarityChecker As IStringSimilarityChecker
    Get
      Return mySimilarityChecker
    End Get
    Set(ByVal value As IStringSimilarityChecker)
      mySimilarityChecker = value
    End Set
  End Property 'SimilarityChecker


  ''' <summary>
  '''   Discloses the System.String type name of the rich type to the datagate designer and runtime.
  ''' </summary>
  ''' <value>The text "System.String".</value>
  Protected Overrides ReadOnly Property DataGateRichTypeFullName(ByVal nullable As Boolean) As String
    Get
      Return "System.String"
    End Get
  End Property 'DataGateRichTypeFullName


  ''' <summary>
  ''' Nothing or empty maps to an empty string without calling the encrypter, so an empty value
  ''' stays empty in storage; ConvertToRich mirrors this for decryption.
  ''' </summary>
  Public Function ConvertToPoor(ByVal value As String) As String Implements IDataGateRichTyped(Of String, String).ConvertToPoor
    If String.IsNullOrEmpty(value) Then
      Return String.Empty
    Else
      Return Encrypt(value)
    End If
  End Function 'ConvertToPoor


  Public Function ConvertToRich(ByVal value As String) As String Implements IDataGateRichTyped(Of String, String).ConvertToRich
    If String.IsNullOrEmpty(value) Then
      Return String.Empty
    Else
      Return Decrypt(value)
    End If
  End Function 'ConvertToRich


  Public Overrides Function DataGateGetFieldPropertyXmlCommentText(ByVal namedObjectToUse As INamedObject) _
  As String
    ' The invariant culture keeps the N0-formatted bounds in generated comments independent of the
    ' machine's culture.
    Return String.Format(Globalization.CultureInfo.InvariantCulture,
                         "{0} Unencryped value minimal length {1:N0}, maximal length {2:N0}.",
                         MyBase.DataGateGetFieldPropertyXmlCommentText(namedObjectToUse), MinDecryptedLength, MaxDecryptedLength)
  End Function 'DataGateGetFieldPropertyXmlCommentText


  Public Overrides ReadOnly Property SupportsMinMaxComputations As Boolean
    Get
      Return False
    End Get
  End Property 'SupportsMinMaxComputations


  ''' <summary>
  ''' The empty override means no supplemental fields are added for this type.
  ''' </summary>
  Public Overrides Sub AutoCreateSupplementalFields(ByVal args As AutoCreateSupplementalFieldsArgs)
    'do nothing
  End Sub 'AutoCreateSupplementalFields


  Private myMinDecryptedLength As Integer
  Private myMaxDecryptedLength As Integer
  Private myEncrypter As IStringEncrypter

  Private myCheckWindowsPassword As Boolean
  Private myFormatDecrypted As Boolean
  ''' <summary>
  ''' With All allowed and None demanded, no character rule applies until the properties are set.
  ''' </summary>
  Private myAllowedCharacterTypes As CharacterTypes = CharacterTypes.All
  Private myDemandedCharacterTypes As CharacterTypes = CharacterTypes.None

  Private mySimilarityChecker As IStringSimilarityChecker

End Class 'EncryptedStringField

End Namespace 'MiraRex.ApplicationCreator.FieldTypes
