' Builds a SEPA outgoing transfer XML file from resource templates. The paying debtor account is
' held in this class, and each transaction in the inherited Transactions collection supplies one
' creditor, amount and remittance text. WriteSepaXml calls Check, then writes the header, one
' filled block per transaction in collection order, and the footer to the same writer.
' DebitorIban, DebitorBic and DebitorName must be set before writing; while unset they stay
' String.Empty and Check rejects them.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Banking
  ''' <summary>
  ''' Provides the methods required to generate a Sepa outgoing transfer file.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class SepaOutgoingTransferGenerator
    Inherits SepaGeneratorBase(Of SepaOutgoingTransferTransaction)

    ''' <summary>
    ''' The maximum length of the debitor name is 70 characters.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MaxDebitorNameLength As Integer = 70

    Private myRequestedExecutionDate As Date

    ''' <summary>
    ''' Gets or sets the requested execution date of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RequestedExecutionDate() As Date
      Get
        Return myRequestedExecutionDate
      End Get
      Set(ByVal Value As Date)
        ' The time of day is dropped, so the header always carries a plain yyyy-MM-dd execution
        ' date.
        myRequestedExecutionDate = Value.Date
      End Set
    End Property

#Region " DebitorIban "

    Private myDebitorIban As String = String.Empty

    ''' <summary>
    ''' Gets or sets the debitor Iban of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DebitorIban() As String
      Get
        Return myDebitorIban
      End Get
      Set(ByVal Value As String)
        If String.IsNullOrEmpty(Value) Then
          Throw New PropertyNullException("DebitorIban")
        End If

        ' The 22 to 27 length window is tested on the raw input with any spaces; spaces are
        ' removed only afterwards, before the IbanRegex test.
        If Value.Length < 22 OrElse Value.Length > 27 Then
          Throw New PropertyValueException("DebitorIban must have a valid length.")
        End If

        Value = Value.Replace(" ", String.Empty)

        If Not Regex.IsMatch(Value, IbanRegex) Then
          Throw New PropertyValueException("Invalid DebitorIban.", "DebitorIban")
        End If

        myDebitorIban = Value
      End Set
    End Property

#End Region

#Region " DebitorBic"

    Private myDebitorBic As String = String.Empty

    ''' <summary>
    ''' Gets or sets the debitor Bic of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DebitorBic() As String
      Get
        Return myDebitorBic
      End Get
      Set(ByVal Value As String)
        If String.IsNullOrEmpty(Value) Then
          Throw New PropertyNullException("DebitorBic")
        End If

        ' Only null, empty and the 8 to 11 character window are checked; the value is stored
        ' unchanged.
        If Value.Length < 8 OrElse Value.Length > 11 Then
          Throw New PropertyValueException("DebitorBic must have a valid length.")
        End If

        myDebitorBic = Value
      End Set
    End Property

#End Region

#Region " DebitorName "

    Private myDebitorName As String = String.Empty

    ''' <summary>
    ''' Gets or sets the debitor name of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property DebitorName() As String
      Get
        Return myDebitorName
      End Get
      Set(ByVal Value As String)
        ' Rejects only null or empty; MaxDebitorNameLength is applied when the name is written,
        ' not on assignment.
        If String.IsNullOrEmpty(Value) Then
          Throw New PropertyNullException("DebitorName")
        End If

        If Value.Length < 1 Then
          Throw New PropertyNullException("DebitorName")
        End If

        myDebitorName = Value
      End Set
    End Property

#End Region


    Public Overrides Sub WriteSepaXml(writer As TextWriter)
      If writer Is Nothing Then
        Throw New ArgumentNullException("writer")
      End If

      ' Validation runs before the first write, so an invalid setup throws without producing
      ' partial output.
      Check()

      Dim s As String

      ' write header
      s = My.Resources.Sepa.SepaOutgoingTransferHeaderXmlTemplate.Trim()
      s = s.Replace("{CreationDateTime}", DateTime.Now.ToString("yyyy-MM-dd'T'HH:mm:ss", CultureInfo.InvariantCulture))
      s = s.Replace("{NumberOfTransactions}", Transactions.Count.ToString(CultureInfo.InvariantCulture))
      ' Header totals cover the whole collection: the count, and the Euro sum with two decimals
      ' and a dot, e.g. 1234.5 is written as 1234.50.
      s = s.Replace("{ControlSum}", Transactions.GetSumOfInstructedAmountInEuro().ToString("0.00", CultureInfo.InvariantCulture))
      ' The initiating party name uses the same 70 character limit as the debtor name.
      s = s.Replace("{InitiatingPartyName}", EncodeTextForSepaXml(Me.InitiatingPartyName, MaxDebitorNameLength))
      s = s.Replace("{MessageId}", EncodeTextForSepaXml(Me.MessageIdentification, 35))
      s = s.Replace("{PaymentInformationIdentification}", EncodeTextForSepaXml(Me.PaymentInformationIdentification, 35))
      s = s.Replace("{RequestedExecutionDate}", Me.RequestedExecutionDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
      s = s.Replace("{DebitorIban}", EncodeTextForSepaXml(Me.DebitorIban, 27))
      s = s.Replace("{DebitorBic}", EncodeTextForSepaXml(Me.DebitorBic, 11))
      s = s.Replace("{DebitorName}", EncodeTextForSepaXml(Me.DebitorName, MaxDebitorNameLength))
      writer.Write(s)

      ' write transaction data
      Dim templateXml As String = My.Resources.Sepa.SepaOutgoingTransferTransactionXmlTemplate.Trim()
      ' Each transaction starts from the trimmed template copy, so values from one block never
      ' carry over to the next.
      For Each transaction As SepaOutgoingTransferTransaction In Transactions
        s = templateXml
        s = s.Replace("{CreditorName}", EncodeTextForSepaXml(transaction.CreditorName, 70))
        s = s.Replace("{CreditorIban}", EncodeTextForSepaXml(transaction.CreditorIban, 27))
        ' The creditor BIC is always placed in the BIC placeholder as given, with no fallback
        ' element for an empty value.
        s = s.Replace("{CreditorBic}", EncodeTextForSepaXml(transaction.CreditorBic, 11))
        s = s.Replace("{InstructedAmountInEuro}", transaction.InstructedAmountInEuro.ToString("0.00", CultureInfo.InvariantCulture))
        s = s.Replace("{UnstructuredRemittance}", EncodeTextForSepaXml(transaction.UnstructuredRemittance, 140))
        writer.Write(s)
      Next

      ' write footer
      writer.WriteLine(My.Resources.Sepa.SepaOutgoingTransferFooterXmlTemplate.TrimEnd())
    End Sub

    ''' <summary>
    ''' Assigning each debtor property to itself reruns its setter, so a value never set (still
    ''' String.Empty) throws PropertyNullException and a set one is validated again; the
    ''' transactions are then checked by their collection.
    ''' </summary>
    Public Overrides Sub Check()
      DebitorIban = DebitorIban
      DebitorBic = DebitorBic
      DebitorName = DebitorName
      Transactions.Check()
    End Sub
  End Class
End Namespace
