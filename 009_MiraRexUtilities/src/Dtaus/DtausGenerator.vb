' Writes fixed-width 128-character records to a TextWriter with Write, with no line breaks. The
' output is one A header, any number of C transfers of two 128-character blocks each, and one E
' footer. A mask of DtausRecords flags enforces that order. The constructor allows only A. After
' A, both C and E are allowed, and C leaves the mask unchanged, so it can repeat. E sets the mask
' to None, so nothing more can be written. Each C record adds to running totals that the footer
' writes and the Sum properties expose.
Option Strict On
Option Explicit On

Imports System
Imports System.Globalization
Imports System.Text
Imports System.IO

Namespace Dtaus
Public Class DtausGenerator
    ''' <summary>
    ''' The ranges match the zero-padded field widths: 8 digits for bank codes, 10 for account
    ''' numbers, and 11 digits of cents for amounts, since 999999999.99 gives 99999999999.
    ''' </summary>
    Public Const MinBlz As Integer = 1
    Public Const MaxBlz As Integer = 99999999
    Public Const MinAccountNumber As Long = 1
    Public Const MaxAccountNumber As Long = 9999999999
    Public Const MinAmount As Decimal = 0.01D
    Public Const MaxAmount As Decimal = 999999999.99D
    ''' <summary>
    ''' Every record is padded or cut to exactly this length.
    ''' </summary>
    Private Const RecordLength As Integer = 128

    Private myTargetStream As TextWriter
    Private myCurrency As DtausCurrency
    Private mySenderBlz As Integer
    Private mySenderName As String
    Private mySenderAccountNumber As Long

    ''' <summary>
    ''' Flags for the record types the next write may use.
    ''' </summary>
    Private myValidDtausRecords As DtausRecords
    ''' <summary>
    ''' Totals of all written transfers, written out by the footer.
    ''' </summary>
    Private mySumAmount As Decimal
    Private mySumBlz As Long
    Private mySumAccount As Long
    Private myRecordCount As Integer

    ''' <summary>
    ''' Every bit of the requested record must be in the mask. With the mask CTransfer Or EFooter
    ''' (6), AHeader (1) gives 1 And 6 = 0, which is not 1, so it throws.
    ''' </summary>
    Private Sub CheckValidRecord(ByVal record As DtausRecords)
        If (record And myValidDtausRecords) <> record Then _
            Throw New InvalidOperationException("This record type is not allowed at this stage.")
    End Sub

    ''' <summary>
    ''' A blank for DM and "1" for Euro, placed at the end of the header and of each second transfer
    ''' block.
    ''' </summary>
    Private Function GetCurrencyCharacter() As Char
        Select Case myCurrency
            Case DtausCurrency.DM
                Return " "c
            Case DtausCurrency.Euro
                Return "1"c
        End Select
    End Function

    ''' <summary>
    ''' Uppercases with the current culture, expands umlauts and ß, and maps É to E. It then drops
    ''' every character that is neither a letter nor a digit nor one of " .,&amp;-/+*%$", and pads
    ''' or cuts the result. "Müller &amp; Co." becomes "MUELLER &amp; CO." padded to 27.
    ''' </summary>
    Private Shared Function GetDtausString(ByVal unformattedString As String, ByVal length As Integer) As String
        'Normalize some values
        unformattedString = unformattedString.ToUpper(CultureInfo.CurrentCulture) _
            .Replace("Ä", "AE").Replace("Ö", "OE").Replace("Ü", "UE").Replace("ß", "SS") _
            .Replace("É", "E")
        Dim result As New StringBuilder
        For Each c As Char In unformattedString
            If Char.IsLetterOrDigit(c) OrElse " .,&-/+*%$".IndexOf(c) >= 0 Then result.Append(c)
        Next
        Return result.ToString.PadRight(length).Substring(0, length)
    End Function

    ''' <summary>
    ''' Only one of the two cent fields is non-zero. A Euro amount of 12.34 gives 0 here and 1234 in
    ''' GetEuroCent.
    ''' </summary>
    Private Function GetDMCent(ByVal amount As Decimal) As Decimal
        If myCurrency = DtausCurrency.DM Then
            Return amount * 100
        Else
            Return 0
        End If
    End Function

    Private Function GetEuroCent(ByVal amount As Decimal) As Decimal
        If myCurrency = DtausCurrency.Euro Then
            Return amount * 100
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Validates the sender data, then allows only the A header.
    ''' </summary>
    Public Sub New(ByVal targetStream As TextWriter, ByVal currency As DtausCurrency, ByVal senderBlz As Integer, ByVal senderAccountNumber As Long, ByVal senderName As String)
        If targetStream Is Nothing Then Throw New ArgumentNullException(NameOf(targetStream))
        If senderBlz < MinBlz Or senderBlz > MaxBlz Then Throw New ArgumentOutOfRangeException(NameOf(senderBlz))
        If senderAccountNumber < MinAccountNumber Or senderAccountNumber > MaxAccountNumber Then Throw New ArgumentOutOfRangeException(NameOf(senderAccountNumber))
        If String.IsNullOrEmpty(senderName) Then Throw New ArgumentNullException(NameOf(senderName))

        myTargetStream = targetStream
        myCurrency = currency
        mySenderBlz = senderBlz
        mySenderAccountNumber = senderAccountNumber
        mySenderName = senderName
        myValidDtausRecords = DtausRecords.AHeader
    End Sub

    Public ReadOnly Property TargetStream() As TextWriter
        Get
            Return myTargetStream
        End Get
    End Property

    Public ReadOnly Property Currency() As DtausCurrency
        Get
            Return myCurrency
        End Get
    End Property

    Public ReadOnly Property SenderBlz() As Integer
        Get
            Return mySenderBlz
        End Get
    End Property

    Public ReadOnly Property SenderAccountNumber() As Long
        Get
            Return mySenderAccountNumber
        End Get
    End Property

    Public ReadOnly Property SenderName() As String
        Get
            Return mySenderName
        End Get
    End Property

    Public ReadOnly Property ValidDtausRecords() As DtausRecords
        Get
            Return myValidDtausRecords
        End Get
    End Property

    Public Sub WriteAHeaderRecord()
        CheckValidRecord(DtausRecords.AHeader)
        ' Sender bank code (8 digits), sender name (27), today's date as ddMMyy, sender account
        ' (10 digits) and the currency character at the end.
        myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, "0128ALK{0:00000000}00000000{1}{2:ddMMyy}    {3:0000000000}                                                         {4}", _
            mySenderBlz, GetDtausString(mySenderName, 27), Date.Today, mySenderAccountNumber, GetCurrencyCharacter).PadRight(RecordLength).Substring(0, RecordLength))
        myValidDtausRecords = DtausRecords.CTransfer Or DtausRecords.EFooter
    End Sub

    ''' <summary>
    ''' The arguments are checked before the record order, so a bad argument is reported even when a
    ''' transfer is out of order.
    ''' </summary>
    Public Sub WriteCTransferRecord(ByVal receiverBlz As Integer, ByVal receiverAccountNumber As Long, ByVal amount As Decimal, ByVal receiverName As String, ByVal text As String)
        If receiverBlz < MinBlz Or receiverBlz > MaxBlz Then Throw New ArgumentOutOfRangeException(NameOf(receiverBlz))
        If receiverAccountNumber < MinAccountNumber Or receiverAccountNumber > MaxAccountNumber Then Throw New ArgumentOutOfRangeException(NameOf(receiverAccountNumber))
        If amount < MinAmount Or amount > MaxAmount Then Throw New ArgumentOutOfRangeException(NameOf(amount))
        If String.IsNullOrEmpty(receiverName) Then Throw New ArgumentNullException(NameOf(receiverName))
        If String.IsNullOrEmpty(text) Then Throw New ArgumentNullException(NameOf(text))

        CheckValidRecord(DtausRecords.CTransfer)
        ' First block: receiver bank code and account, DM cents, sender bank code and account,
        ' Euro cents, and the receiver name.
        myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, "0187C00000000{0:00000000}{1:0000000000}000000000000005000 {2:00000000000}{3:00000000}{4:0000000000}{5:00000000000}   {6}", _
            receiverBlz, receiverAccountNumber, GetDMCent(amount), mySenderBlz, mySenderAccountNumber, GetEuroCent(amount), GetDtausString(receiverName, 27)).PadRight(RecordLength).Substring(0, RecordLength))

        ' Second block: sender name, purpose text (27 characters each) and the currency character.
        myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, "{0}{1}{2}  00", GetDtausString(mySenderName, 27), GetDtausString(text, 27), GetCurrencyCharacter).PadRight(RecordLength).Substring(0, RecordLength))

        ' Totals are updated only after both blocks are written; they feed the footer.
        mySumAccount += receiverAccountNumber
        mySumBlz += receiverBlz
        mySumAmount += amount
        myRecordCount += 1
    End Sub

    ''' <summary>
    ''' An E right after A is allowed and writes a count of 0 with zero sums.
    ''' </summary>
    Public Sub WriteEFooterRecord()
        CheckValidRecord(DtausRecords.EFooter)
        ' Count (7 digits), DM cents total (13), account sum (17), bank code sum (17) and Euro
        ' cents total (13).
        myTargetStream.Write(String.Format(CultureInfo.InvariantCulture, "0128E     {0:0000000}{1:0000000000000}{2:00000000000000000}{3:00000000000000000}{4:0000000000000}", _
            myRecordCount, GetDMCent(mySumAmount), mySumAccount, mySumBlz, GetEuroCent(mySumAmount)).PadRight(RecordLength).Substring(0, RecordLength))
        myValidDtausRecords = DtausRecords.None
    End Sub

    Public ReadOnly Property SumAmount() As Decimal
        Get
            Return mySumAmount
        End Get
    End Property

    Public ReadOnly Property SumBlz() As Long
        Get
            Return mySumBlz
        End Get
    End Property

    Public ReadOnly Property SumAccount() As Long
        Get
            Return mySumAccount
        End Get
    End Property

    Public ReadOnly Property RecordCount() As Integer
        Get
            Return myRecordCount
        End Get
    End Property
End Class
End Namespace
