Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Banking

''' <summary>
''' IBAN and BIC helpers for SEPA payments.
''' </summary>
Public Class SepaHelper
    ''' <summary>Two letters country code, two check digits, 11 to 30 letters or digits (BBAN)</summary>
    Public Const IbanRegex As String = "^[A-Z]{2}[0-9]{2}[A-Z0-9]{11,30}$"
    ''' <summary>Bank code (4 letters), country code (2 letters), location (2), optional branch (3)</summary>
    Public Const BicRegex As String = "^[A-Z]{6}[A-Z0-9]{2}([A-Z0-9]{3})?$"
    ''' <summary>Creditor identifier: country code, two check digits, business code, national identifier</summary>
    Public Const PrivateIdentificationRegex As String = "^[A-Z]{2}[0-9]{2}[A-Z0-9]{3}[A-Z0-9]{1,28}$"

    Private Const CountryCodeGermany As String = "DE"
    Private Const NumericalCountryCodeGermany As String = "131400"
    Private myCountryCodePattern As New Regex("^[A-Z]{2}$")
    Private myAccountNumberPattern As New Regex("^[0-9]{4,10}$")
    Private myBankCodePattern As New Regex("^[0-9]{8}$")
    Private myAccountNumber As String
    Private myBankCode As String

    ''' <summary>
    ''' Reads the normalized values that CheckParameters stores on this instance, not its own
    ''' arguments, so each call overwrites that state.
    ''' </summary>
    Public Function CreateIbanGerman(ByVal accountNumber As String, ByVal bankCode As String) As String
        CheckParameters(accountNumber, bankCode)

        ' BBAN is the 8-digit bank code plus the account number zero-padded to 10 digits, 18
        ' digits in all, e.g. "12345678" and "4711" give "123456780000004711".
        Dim bban As String = myBankCode & New String("0"c, 10 - myAccountNumber.Length) & myAccountNumber
        ' The 24-digit number exceeds Int64, so Decimal is used; 98 minus (value mod 97) always
        ' falls in 1..98.
        Dim checkDigits As Integer = 98 - Convert.ToInt32(Decimal.Remainder(CDec(bban & NumericalCountryCodeGermany), 97))

        ' D2 keeps single-digit check digits two wide, so the result is always 22 characters.
        Return String.Format(CultureInfo.InvariantCulture, "{0}{1:D2}{2}", CountryCodeGermany, checkDigits, bban)
    End Function

    Public Function GetNumericalCountryCode(ByVal countryCode As String) As String
        If String.IsNullOrEmpty(countryCode) Then Throw New ArgumentNullException("countryCode")
        countryCode = countryCode.ToUpper()

        If Not myCountryCodePattern.IsMatch(countryCode) Then Throw New ArgumentException("Parameter must have two upper case letters", "countryCode")

        Dim result As New StringBuilder
        For i As Integer = 0 To 1
            Dim value As Integer = Convert.ToInt32(countryCode.Chars(i))
            If value >= Convert.ToInt32("A"c) AndAlso value <= Convert.ToInt32("Z"c) Then
                ' Letters map A=10 through Z=35.
                result.Append((value - Convert.ToInt32("A"c) + 10).ToString("00", CultureInfo.InvariantCulture))
            Else
                Throw New ArgumentException("Invalid country code")
            End If
        Next i

        result.Append("00")
        Return result.ToString()
    End Function

    ''' <summary>
    ''' True if iban (blanks allowed) has the form of an IBAN and its check digits fit: with the
    ''' first four characters moved to the end and letters read as 10 (A) to 35 (Z), the number
    ''' leaves 1 when divided by 97.
    ''' </summary>
    Public Shared Function IsValidIban(ByVal iban As String) As Boolean
        If iban Is Nothing Then Return False
        iban = iban.Replace(" ", String.Empty)
        If Not Regex.IsMatch(iban, IbanRegex) Then Return False

        Dim remainder As Integer
        For Each c As Char In iban.Substring(4) & iban.Substring(0, 4)
            If Char.IsLetter(c) Then
                remainder = (remainder * 100 + Convert.ToInt32(c) - Convert.ToInt32("A"c) + 10) Mod 97
            Else
                remainder = (remainder * 10 + Convert.ToInt32(c) - Convert.ToInt32("0"c)) Mod 97
            End If
        Next
        Return remainder = 1
    End Function

    ''' <summary>
    ''' True if bic has the form of a BIC, 8 or 11 characters.
    ''' </summary>
    Public Shared Function IsValidBic(ByVal bic As String) As Boolean
        Return bic IsNot Nothing AndAlso Regex.IsMatch(bic, BicRegex)
    End Function

    Private Sub CheckParameters(ByVal accountNumber As String, ByVal bankCode As String)
        If String.IsNullOrEmpty(accountNumber) Then Throw New ArgumentNullException("accountNumber")
        If String.IsNullOrEmpty(bankCode) Then Throw New ArgumentNullException("bankCode")

        ' Spaces and hyphens are dropped from the account number; the bank code drops only spaces.
        accountNumber = accountNumber.Replace(" ", "").Replace("-", "").Trim()
        bankCode = bankCode.Replace(" ", "").Trim

        If Not myAccountNumberPattern.IsMatch(accountNumber) Then Throw New ArgumentException("Parameter must have four to ten numeric digits", "accountNumber")
        If Not myBankCodePattern.IsMatch(bankCode) Then Throw New ArgumentException("Parameter must have 8 numeric digits", "bankCode")

        myAccountNumber = accountNumber
        myBankCode = bankCode
    End Sub
End Class

End Namespace
