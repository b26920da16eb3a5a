''' <summary>The DtausOptionBasedFileDataExporter class creates DTAUS files and reads the sender data from general options.</summary>
Public Class DtausOptionBasedFileDataExporter
    Inherits DtausFileDataExporter

#Region " Internal SenderXXX "
    ''' <summary>
    ''' Only the option names are stored here, and the values are read later in EnsureProperties. A
    ''' missing option therefore surfaces when an export runs, not at construction. Empty names are
    ''' rejected just like null ones.
    ''' </summary>
    Public Sub New(ByVal senderNameOptionName As String, ByVal senderBlzOptionName As String, ByVal senderAccountNumberOptionName As String)
        If String.IsNullOrEmpty(senderNameOptionName) Then Throw New ArgumentNullException("senderNameOptionName")
        If String.IsNullOrEmpty(senderBlzOptionName) Then Throw New ArgumentNullException("senderBlzOptionName")
        If String.IsNullOrEmpty(senderAccountNumberOptionName) Then Throw New ArgumentNullException("senderAccountNumberOptionName")

        mySenderNameOptionName = senderNameOptionName
        mySenderBlzOptionName = senderBlzOptionName
        mySenderAccountNumberOptionName = senderAccountNumberOptionName
    End Sub

    Private mySenderNameOptionName As String
    Private mySenderBlzOptionName As String
    Private mySenderAccountNumberOptionName As String

    ' Load the sender properties from the general options
    Protected Overrides Sub EnsureProperties()
        ' Every call reads the general options anew, so option changes made between calls take
        ' effect. CInt and CLng throw if the stored values cannot be converted to numbers.
        Dim options As OptionCollection = DefaultObjects.ApplicationDescription.GeneralOptions
        SenderName = CStr(options(mySenderNameOptionName).Value)
        SenderBlz = CInt(options(mySenderBlzOptionName).Value)
        SenderAccountNumber = CLng(options(mySenderAccountNumberOptionName).Value)
    End Sub
#End Region

End Class
