Option Strict On

Imports System.Globalization
Imports System.IO
Imports MiraRex.Utilities.StringHandling.StringExtensions
Imports System.Text

Namespace Banking.Dtaus
  ''' <summary>
  ''' Provides the methods required to generate a DTAUS collection/direct debit (lastschrifteinzugsauftrag) or transfer file.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class DtausGenerator

    ''' <summary>
    ''' The minimum output amount of DM that can be processed is 0.01 DM.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MinAmount As Decimal = 0.01D

    ''' <summary>
    ''' The maximum output amount of DM that can be processed is 999,999,999.99 DM.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MaxAmount As Decimal = _
        999999999.99D

    ''' <summary>
    ''' The minimum Bank Code.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MinBlz As Integer = 1

    ''' <summary>
    ''' The maximum Bank Code.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MaxBlz As Integer = _
        99999999

    ''' <summary>
    ''' The minimum account number.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MinAccountNumber As Long = 1L

    ''' <summary>
    ''' The maximum account number a Dtaus file can handle in this version.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MaxAccountNumber As Long = _
        9999999999L

    ''' <summary>
    ''' The internal length of a Dtaus record.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const RecordLength As Integer = 128

    ''' <summary>
    ''' The writer belongs to the caller. This class never flushes or closes it, and records are
    ''' written back to back with no line breaks.
    ''' </summary>
    Private myTargetStream As TextWriter
    Private myCurrency As DtausCurrency
    Private mySenderBlz As Integer
    Private mySenderName As String
    Private mySenderAccountNumber As Long
    Private myValidDtausRecords As DtausRecords
    ''' <summary>
    ''' These running totals are added to by each transfer and written by the footer, so one
    ''' instance produces exactly one file.
    ''' </summary>
    Private mySumAmount As Decimal
    Private mySumBlz As Long
    Private mySumAccount As Long
    Private myRecordCount As Integer
    Private myTransferType As DtausTransferType

    ''' <summary>
    ''' Allowed records form a flag set, and the call passes only if every bit of record is in
    ''' myValidDtausRecords. The order is A header, then any number of C transfers, then the E
    ''' footer. After that the set is None and every write throws.
    ''' </summary>
    Private Sub CheckValidRecord(ByVal record As DtausRecords)
      If (record And myValidDtausRecords) <> record Then
        Throw New InvalidOperationException("This record type is not allowed at this stage.")
      End If
    End Sub

    Private Function GetCurrencyCharacter() As Char
      Select Case myCurrency
        Case DtausCurrency.DM
          Return " "c
        Case DtausCurrency.Euro
          Return "1"c
      End Select
    End Function

    Private Shared Function GetDtausString(ByVal unformattedString As String, ByVal length As Integer) As String
      Debug.Assert(length > 0, "length is zero or negative.")

      ' replace umlauts and convert to upper case
      unformattedString = unformattedString.ReplaceUmlautsAndDiacritics().ToUpper(CultureInfo.CurrentCulture)

      ' Remove all non-consistent characters
      Dim result As New StringBuilder()

      ' Any character other than a letter, a digit or one of " .,&-/+*%$" is dropped, not
      ' replaced, so the following characters move up. From "A_B#C" only "ABC" is kept.
      For i As Integer = 0 To unformattedString.Length - 1
        Dim c As Char = unformattedString.Chars(i)
        If Char.IsLetterOrDigit(c) OrElse " .,&-/+*%$".IndexOf(c) >= 0 Then
          result.Append(c)
        End If
      Next

      ' resize string
      Return result.ToString().PadRight(length).Substring(0, length)
    End Function

    ''' <summary>
    ''' Only the field for the file's currency carries the amount, in whole cents, and the other
    ''' field is 0. In a Euro file, 12.34 gives 0 here and 1234 from GetEuroCent.
    ''' </summary>
    Private Function GetDMCent(ByVal amount As Decimal) As Decimal
      Return If(myCurrency = DtausCurrency.DM, amount * 100, 0)
    End Function

    Private Function GetEuroCent(ByVal amount As Decimal) As Decimal
      Return If(myCurrency = DtausCurrency.Euro, amount * 100, 0)
    End Function

    ''' <summary>
    ''' Creates a new instance of the DtausGenerator class.
    ''' </summary>
    ''' <param name="targetStream">Specifies a System.IO.Stream which holds the target DTAUS file.</param>
    ''' <param name="currency">Specifies the DTAUS file currency.</param>
    ''' <param name="senderBlz">Specifies the sender Bank Code.</param>
    ''' <param name="senderAccountNumber">Specifies the sender account number.</param>
    ''' <param name="senderName">Specifies the sender name.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal targetStream As TextWriter, _
                   ByVal currency As DtausCurrency, _
                   ByVal senderBlz As Integer, ByVal senderAccountNumber As Long, ByVal senderName As String, ByVal transferType As DtausTransferType)
      
      If targetStream Is Nothing Then
        Throw New ArgumentNullException("targetStream")
      End If

      ' These ranges match the field widths: a bank code has at most 8 digits and an account
      ' number at most 10.
      If senderBlz < MinBlz OrElse senderBlz > MaxBlz Then
        Throw New ArgumentOutOfRangeException("senderBlz")
      End If

      If senderAccountNumber < MinAccountNumber OrElse senderAccountNumber > MaxAccountNumber Then
        Throw New ArgumentOutOfRangeException("senderAccountNumber")
      End If

      If String.IsNullOrEmpty(senderName) Then
        Throw New ArgumentNullException("senderName")
      End If

      Me.myTargetStream = targetStream
      Me.myCurrency = currency
      Me.mySenderBlz = senderBlz
      Me.mySenderAccountNumber = senderAccountNumber
      Me.mySenderName = senderName
      ' Until WriteAHeaderRecord runs, only the header is allowed.
      Me.myValidDtausRecords = DtausRecords.AHeader
      Me.myTransferType = transferType
    End Sub

    ''' <summary>
    ''' Gets the target stream of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property TargetStream() As TextWriter
      Get
        Return Me.myTargetStream
      End Get
    End Property

    ''' <summary>
    ''' Gets the currency of this instance.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property Currency() As DtausCurrency
      Get
        Return Me.myCurrency
      End Get
    End Property

    ''' <summary>
    ''' Gets the sender Bank Code.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SenderBlz() As Integer
      Get
        Return Me.mySenderBlz
      End Get
    End Property

    ''' <summary>
    ''' Gets the sender account number.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SenderAccountNumber() As Long
      Get
        Return Me.mySenderAccountNumber
      End Get
    End Property

    ''' <summary>
    ''' Gets the sender name.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SenderName() As String
      Get
        Return Me.mySenderName
      End Get
    End Property

    Public ReadOnly Property TransferType As DtausTransferType
      Get
        Return Me.myTransferType
      End Get
    End Property

    ''' <summary>
    ''' Gets the DtausRecords valid at this stage.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property ValidDtausRecords() As DtausRecords
      Get
        Return Me.myValidDtausRecords
      End Get
    End Property

    ''' <summary>
    ''' Every record is formatted, then padded with spaces or cut to exactly RecordLength
    ''' characters. A change to one field width shifts every field after it.
    ''' </summary>
    Private Const baseAHeaderRecord As String = "0128A{5}K{0:00000000}00000000{1}{2:ddMMyy}    {3:0000000000}                                                         {4}"

    ''' <summary>
    ''' Writes the A header record required to start a DTAUS file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WriteAHeaderRecord()
      CheckValidRecord(DtausRecords.AHeader)
      ' The creation date is the day of writing, in the form ddMMyy.
      myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, baseAHeaderRecord, _
              Me.mySenderBlz, GetDtausString(Me.mySenderName, 27), _
              DateTime.Today, Me.mySenderAccountNumber, Me.GetCurrencyCharacter(), _
              If(Me.myTransferType = DtausTransferType.UeberweisungsGutschrift, "G", "L")).PadRight(RecordLength).Substring(0, RecordLength))

      ' Transfers or the footer may follow, so a file with no transfers is possible.
      Me.myValidDtausRecords = DtausRecords.CTransfer Or DtausRecords.EFooter
    End Sub

    ''' <summary>
    ''' A transfer takes two 128-character blocks. The first holds receiver, amounts and sender. The
    ''' second holds sender name, text and currency character. The receiver name is the last field
    ''' of the first block, so the 128-character cut shortens it to the space that remains.
    ''' </summary>
    Private Const baseCTransRecord0187 As String = "0187C00000000{0:00000000}{1:0000000000}0000000000000{2} {3:00000000000}{4:00000000}{5:0000000000}{6:00000000000}   {7}"
    Private Const baseCTransRecord0230 As String = "{0}{1}{2}  00"

    ''' <summary>
    ''' Writes a transfer record to the DTAUS file.
    ''' </summary>
    ''' <param name="receiverBlz">Specifies the Bank Code of the 'receiver' of the money.</param>
    ''' <param name="receiverAccountNumber">Specifies the account number of the 'receiver' of the money.</param>
    ''' <param name="amount">Specifies the amount of money transferred.</param>
    ''' <param name="receiverName">Specifies the name of the 'receiver' of the money.</param>
    ''' <param name="text">Specifies the text describing the transfer.</param>
    ''' <remarks></remarks>
    Public Sub WriteCTransferRecord(ByVal receiverBlz As Integer, _
                                    ByVal receiverAccountNumber As Long, _
                                    ByVal amount As Decimal, _
                                    ByVal receiverName As String, _
                                    ByVal text As String)

      ' Arguments are checked before the stage, so a bad argument is reported even when the record
      ' is out of order.
      If receiverBlz < MinBlz OrElse receiverBlz > MaxBlz Then
        Throw New ArgumentOutOfRangeException("receiverBlz")
      End If

      If receiverAccountNumber < MinAccountNumber OrElse receiverAccountNumber > MaxAccountNumber Then
        Throw New ArgumentOutOfRangeException("receiverAccountNumber")
      End If

      ' MaxAmount in cents, 99999999999, exactly fills the 11-digit amount fields.
      If amount < MinAmount OrElse amount > MaxAmount Then
        Throw New ArgumentOutOfRangeException("amount")
      End If

      If String.IsNullOrEmpty(receiverName) Then
        Throw New ArgumentNullException("receiverAccountNumber")
      End If

      If String.IsNullOrEmpty(text) Then
        Throw New ArgumentNullException("text")
      End If

      CheckValidRecord(DtausRecords.CTransfer)

      Dim transactionType As String
      ' The transfer type is only checked here, so an unknown value passes the constructor and
      ' fails at the first transfer.
      Select Case Me.myTransferType
        Case DtausTransferType.LastschriftEinzugsermaechtigungsVerfahren
          transactionType = "05000"
        Case DtausTransferType.UeberweisungsGutschrift
          transactionType = "51000"
        Case Else
          Throw New InvalidOperationException("Unknown transfer type.")
      End Select

      ' write record 187
      myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, baseCTransRecord0187, _
              receiverBlz, receiverAccountNumber, transactionType, Me.GetDMCent(amount), _
              Me.mySenderBlz, Me.mySenderAccountNumber, Me.GetEuroCent(amount), GetDtausString(receiverName, RecordLength)).PadRight(RecordLength).Substring(0, RecordLength))
      ' The totals below are added only after both blocks are written, so a write that throws
      ' leaves them unchanged.
      myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, baseCTransRecord0230, _
              GetDtausString(Me.mySenderName, 27), _
              GetDtausString(text, 27), Me.GetCurrencyCharacter()).PadRight(RecordLength).Substring(0, RecordLength))

      ' sum up
      Me.mySumAccount += receiverAccountNumber
      Me.mySumBlz += receiverBlz
      Me.mySumAmount += amount
      Me.myRecordCount += 1
    End Sub

    ''' <summary>
    ''' The footer fields are: transfer count (7 digits), DM cents (13), sum of account numbers
    ''' (17), sum of bank codes (17), Euro cents (13).
    ''' </summary>
    Private Const baseEFooterRecord As String = "0128E     {0:0000000}{1:0000000000000}{2:00000000000000000}{3:00000000000000000}{4:0000000000000}"

    ''' <summary>
    ''' Writes the E footer required to close a Dtaus file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WriteEFooterRecord()

      CheckValidRecord(DtausRecords.EFooter)

      myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, baseEFooterRecord, _
            Me.myRecordCount, Me.GetDMCent(Me.mySumAmount), Me.mySumAccount, Me.mySumBlz, Me.GetEuroCent(Me.mySumAmount)).PadRight(RecordLength).Substring(0, RecordLength))

      ' Nothing may follow the footer, so another file needs a new instance.
      myValidDtausRecords = DtausRecords.None
    End Sub

    ''' <summary>
    ''' Gets the sum of money in the DTAUS file.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SumAmount() As Decimal
      Get
        Return Me.mySumAmount
      End Get
    End Property

    ''' <summary>
    ''' Gets the cross sum of Bank Codes of receivers in the DTAUS file.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SumBlz() As Long
      Get
        Return Me.mySumBlz
      End Get
    End Property

    ''' <summary>
    ''' Gets the cross sum of account numbers of receivers in the DTAUS file.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property SumAccount() As Long
      Get
        Return Me.mySumAccount
      End Get
    End Property

    ''' <summary>
    ''' Gets the number of transfers in the DTAUS file.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public ReadOnly Property RecordCount() As Integer
      Get
        Return Me.myRecordCount
      End Get
    End Property
  End Class
End Namespace
