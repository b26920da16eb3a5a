Imports System
Imports System.IO
Imports System.Text
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Banking
Imports MiraRex.Utilities.Banking.Dtaus

''' <summary>
''' Writes rows from a data accessor as a DTAUS file in euro: one A header record, one C transfer
''' record per row, then one E footer record.
''' </summary>
Public Class DtausFileDataExporter
    Implements IFileDataExporter

    Private myFileName As String = String.Empty
    Private mySenderBlz As Integer
    Private mySenderAccountNumber As Long
    Private mySenderName As String
    Private myBlzFieldName As String = String.Empty
    Private myAccountNumberFieldName As String = String.Empty
    Private myAmountFieldName As String = String.Empty
    Private myReceiverNameFieldName As String = String.Empty
    Private myTextFieldName As String = String.Empty
    Private myTransferType As DtausTransferType = DtausTransferType.Invalid
    Property SenderBlz As Integer
        Get
            Return Me.mySenderBlz
        End Get
        Set(value As Integer)
            ' A BLZ has at most eight digits, so the valid range is 1 to 99999999.
            If (value < 1) Or (value > 99999999) Then Throw New PropertyOutOfRangeException("SenderBlz")
            Me.mySenderBlz = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt die Kontonummer des Senders an.
    ''' </summary>
    Property SenderAccountNumber As Long
        Get
            Return Me.mySenderAccountNumber
        End Get
        Set(value As Long)
            ' Up to ten digits, e.g. 9999999999, which exceeds Integer and is why this is a Long.
            If (value < 1) Or (value > 9999999999) Then Throw New PropertyOutOfRangeException("SenderAccountNumber")
            Me.mySenderAccountNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Namen des Senders an.
    ''' </summary>
    ''' <remarks>
    ''' Bei Überweisungen muß der Name des Senders mit dem des
    ''' Kontoinhabers übereinstimmen.
    ''' </remarks>
    Property SenderName As String
        Get
            Return Me.mySenderName
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("SenderName")
            Me.mySenderName = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Namen der Spalte an, in der sich die BLZ befindet.
    ''' </summary>
    Property BlzFieldName As String
        Get
            Return Me.myBlzFieldName
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("BlzFieldName")
            Me.myBlzFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Namen der Spalte an, in der sich die Kontonummer des Empfängers befindet.
    ''' </summary>
    Property AccountNumberFieldName As String
        Get
            Return Me.myAccountNumberFieldName
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("AccountNumberFieldName")
            Me.myAccountNumberFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Namen der Spalte an, in der sich der Betrag befindet.
    ''' </summary>
    Property AmountFieldName As String
        Get
            Return Me.myAmountFieldName
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("AmountFieldName")
            Me.myAmountFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Namen der Spalte an, in der sich der Name des Empfängers befindet.
    ''' </summary>
    Property ReceiverNameFieldName As String
        Get
            Return Me.myReceiverNameFieldName
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("ReceiverNameFieldName")
            Me.myReceiverNameFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Namen der Spalte an, in der sich der Überweisungstext befindet.
    ''' </summary>
    Property TextFieldName As String
        Get
            Return Me.myTextFieldName
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then Throw New PropertyNullException("TextFieldName")
            Me.myTextFieldName = value
        End Set
    End Property

    ''' <summary>
    ''' Gibt den Typ der Dtaus-Datei an.
    ''' </summary>
    ''' <remarks>
    ''' Ein gültiger Wert muß gesetzt sein, von der Klasse wird hier nichts
    ''' geprüft.
    ''' </remarks>
    Property TransferType As DtausTransferType
        Get
            Return Me.myTransferType
        End Get
        Set(value As DtausTransferType)
            Me.myTransferType = value
        End Set
    End Property

    Function ExportData(accessor As DataAccessor) As Integer Implements IFileDataExporter.ExportData
        ' Passes a one-element array holding a new Object as the reader parameters.
        Return Me.ExportData(accessor, New Object() {New Object})
    End Function

    ''' <summary>
    ''' Gibt die Bankleitzahl zurück. Als Standardkonvertierung kommt eine CInt()
    ''' zum Einsatz. Z.B. bei Verwendung einer double-Spalte muß das überschrieben
    ''' werden.
    ''' </summary>
    ''' <param name="value">Der Wert aus der Datenquelle.</param>
    Protected Overridable Function GetBlz(ByVal value As Object) As Integer
        Return CInt(value)
    End Function

    Protected Overridable Function GetAccountNumber(ByVal value As Object) As Long
        Return CLng(value)
    End Function

    Protected Overridable Function GetAmount(ByVal value As Object) As Decimal
        Return CDec(value)
    End Function

    Protected Overridable Function GetReceiverName(ByVal value As Object) As String
        Return CStr(value)
    End Function

    Protected Overridable Function GetText(ByVal value As Object) As String
        Return CStr(value)
    End Function

    ''' <summary>
    ''' Hook for derived classes to fill in properties before they are validated.
    ''' </summary>
    Protected Overridable Sub EnsureProperties()
    End Sub

    Function ExportData(accessor As DataAccessor, ParamArray parameters() As Object) As Integer Implements IFileDataExporter.ExportData
        Me.EnsureProperties()

        ' These self-assignments run each setter's check, so a missing or invalid value throws
        ' before any file is opened. For example, SenderBlz left at 0 fails the range check.
        ' TransferType is not checked and may still be Invalid.
        Me.SenderBlz = Me.SenderBlz
        Me.SenderAccountNumber = Me.SenderAccountNumber
        Me.SenderName = Me.SenderName

        Me.BlzFieldName = Me.BlzFieldName
        Me.AccountNumberFieldName = Me.AccountNumberFieldName
        Me.AmountFieldName = Me.AmountFieldName
        Me.ReceiverNameFieldName = Me.ReceiverNameFieldName
        Me.TextFieldName = Me.TextFieldName

        ' The reader is opened first, so if the query fails no file is created.
        Using dr As IDataReader = accessor.ExecuteReader(parameters)
            ' Code page 437. An existing file is overwritten because append is False.
            Using sw As StreamWriter = New StreamWriter(Me.myFileName, False, Encoding.GetEncoding(437))
                Dim dtg As New DtausGenerator(sw, DtausCurrency.Euro, Me.mySenderBlz, Me.mySenderAccountNumber, Me.mySenderName, Me.myTransferType)
                dtg.WriteAHeaderRecord()
                Do While dr.Read()
                    ' Each column value goes through an overridable converter. The default CInt,
                    ' CLng, CDec and CStr calls throw on DBNull.
                    dtg.WriteCTransferRecord(Me.GetBlz(dr.Item(Me.myBlzFieldName)), Me.GetAccountNumber(dr.Item(Me.myAccountNumberFieldName)), Me.GetAmount(dr.Item(Me.myAmountFieldName)), Me.GetReceiverName(dr.Item(Me.myReceiverNameFieldName)), Me.GetText(dr.Item(Me.myTextFieldName)))
                Loop
                dtg.WriteEFooterRecord()
                ' The returned count comes from the generator after the footer has been written.
                Return dtg.RecordCount
            End Using
        End Using
    End Function

    Property FileName As String Implements IFileDataExporter.FileName
        Get
            Return Me.myFileName
        End Get
        Set(value As String)
            ' FileName starts empty and cannot be set to empty, so it must be assigned before
            ' ExportData. Otherwise StreamWriter receives an empty path and throws.
            If String.IsNullOrEmpty(value) Then Throw New ArgumentOutOfRangeException("value", "FileName must not be empty.")
            Me.myFileName = value
        End Set
    End Property
End Class
