' Builds a SEPA incoming charge XML file from resource templates by replacing {Name} placeholders.
' The creditor settings come from this class, and the transaction data comes from the inherited
' Transactions collection. Callers set PrivateIdentification, CreditorName, CreditorIban and
' CreditorBic, plus the inherited InitiatingPartyName, before calling WriteSepaXml. WriteSepaXml
' runs Check first and stops with an exception while any of these is still empty. Output goes to
' one writer in three parts: a header, then one block per transaction in collection order carrying
' the debtor account, mandate and amount, then the footer.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions

Namespace Banking
  ''' <summary>
  ''' Provides the methods required to generate a SEPA incoming charge file.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class SepaIncomingChargeGenerator
    Inherits SepaGeneratorBase(Of SepaIncomingChargeTransaction)



    ''' <summary>
    ''' The maximum length of the creditor name is 70 characters.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MaxCreditorNameLength As Integer = 70


#Region " PrivateIdentification "

    ''' <summary>
    ''' Starts as String.Empty and the setter rejects empty values, so it stays empty only while
    ''' never assigned; Check relies on this to detect a missing value.
    ''' </summary>
    Private myPrivateIdentification As String = String.Empty

    ''' <summary>
    ''' Gets or sets the creditor private identification of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property PrivateIdentification() As String
      Get
        Return myPrivateIdentification
      End Get
      Set(ByVal Value As String)
        ' Validation order is null or empty, then more than 35 characters, then no match for
        ' PrivateIdentificationRegex; an accepted value is stored unchanged.
        If String.IsNullOrEmpty(Value) Then
          Throw New PropertyNullException("PrivateIdentification")
        End If

        If Value.Length > 35 Then
          Throw New PropertyValueException("PrivateIdentification is too long.", "PrivateIdentification")
        End If

        If Not Regex.IsMatch(Value, PrivateIdentificationRegex) Then
          Throw New PropertyValueException("Invalid PrivateIdentification.", "PrivateIdentification")
        End If

        myPrivateIdentification = Value
      End Set
    End Property

#End Region

#Region " CreditorName "

    Private myCreditorName As String = String.Empty

    ''' <summary>
    ''' Gets or sets the creditor name of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CreditorName() As String
      Get
        Return myCreditorName
      End Get
      Set(ByVal Value As String)
        ' Only null or empty is rejected on assignment; MaxCreditorNameLength is not checked here
        ' but is passed to EncodeTextForSepaXml when the name is written.
        If String.IsNullOrEmpty(Value) Then
          Throw New PropertyNullException("CreditorName")
        End If

        If Value.Length < 1 Then
          Throw New PropertyNullException("CreditorName")
        End If

        myCreditorName = Value
      End Set
    End Property

#End Region

#Region " CreditorIban "

    Private myCreditorIban As String = String.Empty

    ''' <summary>
    ''' Gets or sets the creditor Iban of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CreditorIban() As String
      Get
        Return myCreditorIban
      End Get
      Set(ByVal Value As String)
        If String.IsNullOrEmpty(Value) Then
          Throw New PropertyNullException("CreditorIban")
        End If

        ' The 22 to 27 character window is tested on the raw input, with any spaces still in it.
        If Value.Length < 22 OrElse Value.Length > 27 Then
          Throw New PropertyValueException("CreditorIban must have a valid length.")
        End If

        ' Spaces are stripped before the pattern test, so the stored IBAN never contains spaces.
        Value = Value.Replace(" ", String.Empty)

        If Not Regex.IsMatch(Value, IbanRegex) Then
          Throw New PropertyValueException("Invalid CreditorIban.", "CreditorIban")
        End If

        myCreditorIban = Value
      End Set
    End Property

#End Region

#Region " CreditorBic"

    Private myCreditorBic As String = String.Empty

    ''' <summary>
    ''' Gets or sets the creditor Bic of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property CreditorBic() As String
      Get
        Return myCreditorBic
      End Get
      Set(ByVal Value As String)
        If String.IsNullOrEmpty(Value) Then
          Throw New PropertyNullException("CreditorBic")
        End If

        ' Only null, empty and the 8 to 11 character window are checked; the BIC gets no pattern
        ' test and is stored as given.
        If Value.Length < 8 OrElse Value.Length > 11 Then
          Throw New PropertyValueException("CreditorBic must have a valid length.")
        End If

        myCreditorBic = Value
      End Set
    End Property

#End Region

    Private myRequestedCollectionDate As Date

    ''' <summary>
    ''' Gets or sets the requested collection date of the transaction collection of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property RequestedCollectionDate() As Date
      Get
        Return myRequestedCollectionDate
      End Get
      Set(ByVal Value As Date)
        ' Only the date part is kept, so a value with a time of day is stored as midnight of that
        ' day, and the header shows it as yyyy-MM-dd.
        myRequestedCollectionDate = Value.Date
      End Set
    End Property


    ''' <summary>
    ''' Gets or sets a value indicating whether the charges in this file are first charges.
    ''' </summary>
    ''' <value>
    ''' <c>True</c> if these are the first charges of this batch; otherwise, <c>false</c>.
    ''' </value>
    Public Property IsFirstCharge() As Boolean

    Public Overrides Sub WriteSepaXml(writer As TextWriter)
      If writer Is Nothing Then
        Throw New ArgumentNullException("writer")
      End If

      ' Validation runs before the first write, so an invalid setup throws without putting any
      ' partial output on the writer.
      Check()

      Dim s As String

      ' write header
      s = My.Resources.Sepa.SepaIncomingChargeHeaderXmlTemplate.Trim()
      ' Local time to the second with no time zone offset, formatted with the invariant culture so
      ' digits and separators don't depend on the machine's culture.
      s = s.Replace("{CreationDateTime}", DateTime.Now.ToString("yyyy-MM-dd'T'HH:mm:ss", CultureInfo.InvariantCulture))
      s = s.Replace("{NumberOfTransactions}", Transactions.Count.ToString(CultureInfo.InvariantCulture))
      ' The control sum is the Euro total of all transactions with two decimals and a dot
      ' separator, e.g. a total of 12.5 is written as 12.50.
      s = s.Replace("{ControlSum}", Transactions.GetSumOfInstructedAmountInEuro().ToString("0.00", CultureInfo.InvariantCulture))
      ' FRST when IsFirstCharge is true, otherwise RCUR; the auto property defaults to False, so
      ' the file is marked recurring unless it is set.
      s = s.Replace("{FirstOrRecurring}", LogicFunctions.IIf(Of String)(IsFirstCharge, "FRST", "RCUR"))
      ' Each text value goes through EncodeTextForSepaXml with its field's maximum length: 70 for
      ' names, 35 for identifiers, 27 for IBANs, 11 for BICs and 140 for remittance text.
      s = s.Replace("{InitiatingPartyName}", EncodeTextForSepaXml(Me.InitiatingPartyName, MaxCreditorNameLength))
      s = s.Replace("{MessageId}", EncodeTextForSepaXml(Me.MessageIdentification, 35))
      s = s.Replace("{PaymentInformationIdentification}", EncodeTextForSepaXml(Me.PaymentInformationIdentification, 35))
      s = s.Replace("{RequestedCollectionDate}", Me.RequestedCollectionDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
      s = s.Replace("{CreditorName}", EncodeTextForSepaXml(Me.CreditorName, MaxCreditorNameLength))
      s = s.Replace("{CreditorIban}", EncodeTextForSepaXml(Me.CreditorIban, 27))
      s = s.Replace("{CreditorBic}", EncodeTextForSepaXml(Me.CreditorBic, 11))
      s = s.Replace("{PrivateIdentification}", EncodeTextForSepaXml(Me.PrivateIdentification, 35))
      writer.Write(s)

      ' write transaction data
      Dim templateXml As String = My.Resources.Sepa.SepaIncomingChargeTransactionXmlTemplate.Trim()
      ' The template is read and trimmed once; each pass starts s from that copy, so placeholders
      ' filled for one transaction never carry into the next block.
      For Each transaction As SepaIncomingChargeTransaction In Transactions
        s = templateXml
        s = s.Replace("{InstructedAmountInEuro}", transaction.InstructedAmountInEuro.ToString("0.00", CultureInfo.InvariantCulture))
        s = s.Replace("{MandateIdentification}", EncodeTextForSepaXml(transaction.MandateIdentification, 35))
        s = s.Replace("{DateOfSignature}", transaction.DateOfSignature.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        s = s.Replace("{DebitorIban}", EncodeTextForSepaXml(transaction.DebitorIban, 27))
        ' An empty debtor BIC is written as an Othr element with the id NOTPROVIDED instead of a
        ' BIC element; DebitorBic must not be Nothing here, because its Length is read.
        If transaction.DebitorBic.Length = 0 Then
          s = s.Replace("{DebitorBicTag}", "<Othr><Id>NOTPROVIDED</Id></Othr>")
        Else
          s = s.Replace("{DebitorBicTag}", "<BIC>" & EncodeTextForSepaXml(transaction.DebitorBic, 11) & "</BIC>")
        End If
        s = s.Replace("{DebitorName}", EncodeTextForSepaXml(transaction.DebitorName, 70))
        s = s.Replace("{UnstructuredRemittance}", EncodeTextForSepaXml(transaction.UnstructuredRemittance, 140))
        writer.Write(s)
      Next

      ' write footer
      writer.WriteLine(My.Resources.Sepa.SepaIncomingChargeFooterXmlTemplate.TrimEnd())
    End Sub

    ''' <summary>
    ''' Throws InvalidOperationException for the first empty value, in this order:
    ''' InitiatingPartyName, PrivateIdentification, CreditorName, CreditorIban, CreditorBic.
    ''' </summary>
    Public Overrides Sub Check()
      If Me.InitiatingPartyName.Length < 1 Then
        Throw New InvalidOperationException("InitiatingPartyName must be filled first.")
      End If

      If Me.PrivateIdentification.Length < 1 Then
        Throw New InvalidOperationException("PrivateIdentification must be filled first.")
      End If

      If Me.CreditorName.Length < 1 Then
        Throw New InvalidOperationException("CreditorName must be filled first.")
      End If

      If Me.CreditorIban.Length < 1 Then
        Throw New InvalidOperationException("CreditorIban must be filled first.")
      End If

      If Me.CreditorBic.Length < 1 Then
        Throw New InvalidOperationException("CreditorBic must be filled first.")
      End If

      ' Assigning each property to itself reruns its setter, so the stored values pass the same
      ' validation as on first assignment; PrivateIdentification is not rerun here.
      CreditorBic = CreditorBic
      CreditorIban = CreditorIban
      CreditorName = CreditorName

      ' Transaction validation is left to the collection's own Check, which runs after the
      ' creditor checks, so creditor errors are reported first.
      Transactions.Check()
    End Sub
  End Class
End Namespace
