Option Strict On
Option Explicit On
Option Infer Off

Imports System.Collections.ObjectModel
Imports System.IO

Namespace Banking
  ''' <summary>
  ''' The common part of the SEPA file generators: the values of the group header, the
  ''' transactions, and the text encoding for the XML templates.
  ''' </summary>
  Public MustInherit Class SepaGeneratorBase(Of T As SepaTransactionBase)

    Public Const IbanRegex As String = SepaHelper.IbanRegex
    Public Const PrivateIdentificationRegex As String = SepaHelper.PrivateIdentificationRegex

    ''' <summary>The name of the party that sends the file.</summary>
    Public Property InitiatingPartyName() As String = String.Empty

    ''' <summary>The file's unique message identification, up to 35 characters; a new one by default.</summary>
    Public Property MessageIdentification() As String = Guid.NewGuid().ToString("N")

    ''' <summary>The identification of the payment information block, up to 35 characters; a new one by default.</summary>
    Public Property PaymentInformationIdentification() As String = Guid.NewGuid().ToString("N")

    Private myTransactions As New SepaTransactionCollection(Of T)

    Public ReadOnly Property Transactions() As SepaTransactionCollection(Of T)
      Get
        Return myTransactions
      End Get
    End Property

    ''' <summary>Checks all values, then writes the SEPA XML file to writer.</summary>
    Public MustOverride Sub WriteSepaXml(ByVal writer As TextWriter)

    ''' <summary>Throws if a value is missing or invalid.</summary>
    Public MustOverride Sub Check()

    ''' <summary>
    ''' Cuts text to maxLength characters and escapes it for XML; Nothing gives an empty text.
    ''' </summary>
    Protected Shared Function EncodeTextForSepaXml(ByVal text As String, ByVal maxLength As Integer) As String
      If text Is Nothing Then Return String.Empty
      If text.Length > maxLength Then text = text.Substring(0, maxLength)
      Return System.Security.SecurityElement.Escape(text)
    End Function

  End Class

  ''' <summary>
  ''' The transactions of a SEPA file.
  ''' </summary>
  Public Class SepaTransactionCollection(Of T As SepaTransactionBase)
    Inherits Collection(Of T)

    Public Function GetSumOfInstructedAmountInEuro() As Decimal
      Dim sum As Decimal
      For Each transaction As T In Me
        sum += transaction.InstructedAmountInEuro
      Next
      Return sum
    End Function

    ''' <summary>A file holds at least one transaction, and each must pass its own Check.</summary>
    Public Sub Check()
      If Count = 0 Then Throw New InvalidOperationException("There must be at least one transaction.")
      For Each transaction As T In Me
        If transaction Is Nothing Then Throw New InvalidOperationException("A transaction is missing.")
        transaction.Check()
      Next
    End Sub
  End Class

  ''' <summary>
  ''' One payment of a SEPA file: its amount and its text.
  ''' </summary>
  Public MustInherit Class SepaTransactionBase

    ''' <summary>The amount in Euro, at least 0.01, with at most two decimals.</summary>
    Public Property InstructedAmountInEuro() As Decimal

    ''' <summary>The remittance text, up to 140 characters.</summary>
    Public Property UnstructuredRemittance() As String = String.Empty

    Public Overridable Sub Check()
      If InstructedAmountInEuro < 0.01D OrElse InstructedAmountInEuro > 999999999.99D OrElse _
         Decimal.Round(InstructedAmountInEuro, 2) <> InstructedAmountInEuro Then
        Throw New PropertyValueException("Invalid InstructedAmountInEuro.", "InstructedAmountInEuro")
      End If
      If UnstructuredRemittance Is Nothing Then Throw New PropertyNullException("UnstructuredRemittance")
    End Sub

    ''' <summary>Throws if value is empty; longer names are cut when written.</summary>
    Protected Shared Sub CheckName(ByVal value As String, ByVal propertyName As String)
      If String.IsNullOrEmpty(value) Then Throw New PropertyNullException(propertyName)
    End Sub

    ''' <summary>Throws unless value is an IBAN whose check digits fit.</summary>
    Protected Shared Sub CheckIban(ByVal value As String, ByVal propertyName As String)
      If String.IsNullOrEmpty(value) Then Throw New PropertyNullException(propertyName)
      If Not SepaHelper.IsValidIban(value) Then Throw New PropertyValueException("Invalid " & propertyName & ".", propertyName)
    End Sub

    ''' <summary>Throws unless value is a BIC; an empty value passes where allowEmpty is set.</summary>
    Protected Shared Sub CheckBic(ByVal value As String, ByVal propertyName As String, ByVal allowEmpty As Boolean)
      If value Is Nothing OrElse (value.Length = 0 AndAlso Not allowEmpty) Then Throw New PropertyNullException(propertyName)
      If value.Length > 0 AndAlso Not SepaHelper.IsValidBic(value) Then Throw New PropertyValueException("Invalid " & propertyName & ".", propertyName)
    End Sub

    ''' <summary>The IBAN as it is written: without blanks.</summary>
    Protected Shared Function NormalizeIban(ByVal value As String) As String
      If value Is Nothing Then Return Nothing
      Return value.Replace(" ", String.Empty)
    End Function

  End Class
End Namespace
