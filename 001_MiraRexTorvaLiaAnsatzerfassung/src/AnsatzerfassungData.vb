' Holds the settings and data of an Ansatzerfassung session in a serializable object: the selected
' Rechtsträger, Planvarianten, organisational unit, Bewirtschafter and Haushaltsvermerk, the digit
' masks for each account part, the display options and the comments, together with an
' AnsatzerfassungDataSet. Each setter enforces its own rule: empty GUIDs or names are refused for
' the key selections, Startjahr is range-checked, numbers must not be negative, masks go through
' the nested PatternString, and optional strings are stored as String.Empty instead of Nothing.
' Version starts at InvalidVersion, so CheckVersion rejects an object until Version has been set
' to NeededVersion. Dispose releases the DataSet, and Data returns Nothing from then on.
Imports System.Globalization

<Serializable()> _
Public Class AnsatzerfassungData
    Implements IDisposable

    ''' <summary>
    ''' Initial value of myVersion, so a freshly created object fails CheckVersion until Version is
    ''' set explicitly.
    ''' </summary>
    Public Const InvalidVersion As Integer = 0
    ''' <summary>
    ''' The only version number CheckVersion accepts; the list below records what each number added.
    ''' </summary>
    Public Const NeededVersion As Integer = 9

    ' Changes (descending):

    ' 9: 03.09.2008: CustomProperties hinzugefügt

    ' 8: 05.06.2005: Eigene Sichten werden nicht mehr unterstützt.
    '                Die Suchmasken werden nur gespeichert, wenn 
    '                du eine eigene Sicht auswählst.

    ' 7: 19.10.2004: DP-Soll hinzugefügt.

    ' 6: 26.11.2003: Anzeige von Haushaltsstellen, für die keine 
    '                Eingabe möglich ist, hinzugefügt

    ' 5: 30.10.2003: Eigene Sichten hinzugefügt.

    ' 4: 20.06.2003: Ansätze aus dem HH "Soll" werden 
    '                jetzt angezeigt, p-Soll-Ergebnisse hinzugefügt.

    ' 3: 18.02.2003: Anzeige des letzten Kommentars
    '                an entsprechender Steuerung

    ' 2: 28.10.2002: Die Nebenrechnungswerte werden nicht mehr
    '                an der Ergebniszeile angezeigt. Dafür wird
    '                immer der Nebenrechnungswert neben der Steuerung
    '                angezeigt.

    ' 1: 02.03.2001: Version and AnsatzPolicy hinzugefügt.

    ' 0: no change tracking information available

    <Serializable()> _
    Private Class PatternString

        ''' <summary>
        ''' Holds a mask of digits and question marks with a fixed maximum length; it starts as
        ''' maxLength question marks, so maxLength 4 gives "????", and a length of zero or less is
        ''' refused.
        ''' </summary>
        Public Sub New(ByVal maxLength As Integer)
            If maxLength <= 0 Then Throw New ArgumentException("maxLength must be greater than 0.")
            myMaxLength = maxLength
            myPattern = New String("?"c, maxLength)
        End Sub


        ''' <summary>
        ''' Shorter masks than the maximum are accepted: with maximum 4, "12", "1?3?" and even an
        ''' empty string pass, while "12345" or "1a" throw.
        ''' </summary>
        Public Property Pattern() As String
            Get
                Return myPattern
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then Throw New ArgumentNullException("value", "Pattern must not be Nothing.")
                If value.Length > myMaxLength Then Throw New ArgumentException( _
                    String.Format(CultureInfo.CurrentCulture, "Pattern must not be longer than {0} characters.", myMaxLength))
                ' Every character must be a question mark or a character Char.IsDigit accepts; the
                ' first other character aborts the setter.
                For i As Integer = 0 To value.Length - 1
                    If value.Chars(i) <> "?"c And Not Char.IsDigit(value.Chars(i)) Then _
                        Throw New ArgumentException("Pattern may contain digits (0 - 9) and question marks (?) only.")
                Next
                ' Stored only after all checks have passed, so a rejected value leaves the
                ' previous mask in place.
                myPattern = value
            End Set
        End Property


        ''' <summary>
        ''' Fixed by the constructor; nothing changes it later, so each mask keeps the width it was
        ''' created with.
        ''' </summary>
        Private myMaxLength As Integer
        Private myPattern As String

    End Class


#Region "Private Data"

    ''' <summary>
    ''' Starts as Guid.Empty, which the setter refuses, so an empty value here means it has never
    ''' been assigned.
    ''' </summary>
    Private myRechtstraeger As System.Guid
    Private myRechtstraegerBezeichnung As String = String.Empty
    ''' <summary>
    ''' Defaults to two years before the current year at construction time; this default does not go
    ''' through the 1980 to 2099 check of the setter.
    ''' </summary>
    Private myStartjahr As Integer = Now.Year - 2
    Private myPlanvariante01 As System.Guid
    Private myPlanvariante01Bezeichnung As String = String.Empty
    Private myPlanvariante23 As System.Guid
    Private myPlanvariante23Bezeichnung As String = String.Empty
    ''' <summary>
    ''' Not initialised, so it starts as Ist, the zero value of ErgebnisAnzeige.
    ''' </summary>
    Private myErgebnisAnzeige As ErgebnisAnzeige
    ''' <summary>
    ''' Mask widths per field: Sachbuchteil 2, Gliederung 4, Objekt 2, Gruppierung 4, Unterkonto 6,
    ''' and 2 for each Kosten field; each starts as all question marks.
    ''' </summary>
    Private myMusterSachbuchteil As New PatternString(2)
    Private myMusterGliederung As New PatternString(4)
    Private myMusterObjekt As New PatternString(2)
    Private myMusterGruppierung As New PatternString(4)
    Private myMusterUnterkonto As New PatternString(6)
    Private myOrganisatorischeEinheit As System.Guid
    ''' <summary>
    ''' Kept non-Nothing by its setter, which turns Nothing into String.Empty.
    ''' </summary>
    Private myOrganisatorischeEinheitEchtNummer As String = String.Empty
    Private myMusterKostenstelle As New PatternString(2)
    Private myMusterKostentraegerGruppe As New PatternString(2)
    Private myMusterKostentraeger As New PatternString(2)
    Private myBewirtschafter As System.Guid
    Private myBewirtschafterNummer As Integer
    Private myBewirtschafterFullName As String = String.Empty
    Private myHaushaltsvermerk As System.Guid
    Private myHaushaltsvermerkNummer As Integer
    Private myHaushaltsvermerkFullName As String = String.Empty
    ''' <summary>
    ''' Owned by this object: Dispose disposes it and sets the field to Nothing.
    ''' </summary>
    Private myData As New AnsatzerfassungDataSet
    Private myVersion As Integer = InvalidVersion
    Private myOutgoingComment As String = String.Empty
    Private myIncomingComment As String = String.Empty
    ''' <summary>
    ''' Set by Dispose(Boolean) so that a second call releases nothing again.
    ''' </summary>
    Private disposedValue As Boolean ' Dient zur Erkennung redundanter Aufrufe

#End Region


#Region "Properties"

    Public Property Rechtstraeger() As System.Guid
        Get
            Return myRechtstraeger
        End Get
        Set(ByVal value As System.Guid)
            ' Guid.Empty is refused here, unlike OrganisatorischeEinheit, Bewirtschafter and
            ' Haushaltsvermerk, which accept it.
            If value.Equals(System.Guid.Empty) Then Throw New ArgumentException("Rechtstraeger must not be empty.", "value")
            myRechtstraeger = value
        End Set
    End Property

    Public Property RechtstraegerBezeichnung() As String
        Get
            Return myRechtstraegerBezeichnung
        End Get
        Set(ByVal value As String)
            ' Both Nothing and an empty string raise ArgumentNullException, so a name once set can
            ' never become empty again.
            If value Is Nothing OrElse value.Length = 0 Then Throw New ArgumentNullException("value", "RechtstraegerBezeichnung must be non-empty.")
            myRechtstraegerBezeichnung = value
        End Set
    End Property

    Public Property Startjahr() As Integer
        Get
            Return myStartjahr
        End Get
        Set(ByVal value As Integer)
            ' Bounds are inclusive: 1980 and 2099 are accepted, 1979 and 2100 throw.
            If value < 1980 Or 2099 < value Then Throw New ArgumentOutOfRangeException("value", "Startjahr must be between 1980 and 2099.")
            myStartjahr = value
        End Set
    End Property

    Public Property Planvariante01() As System.Guid
        Get
            Return myPlanvariante01
        End Get
        Set(ByVal value As System.Guid)
            ' Same rule as Rechtstraeger: an empty GUID is rejected, while the field still holds
            ' Guid.Empty until first set.
            If value.Equals(System.Guid.Empty) Then Throw New ArgumentException("Planvariante01 must not be empty.", "value")
            myPlanvariante01 = value
        End Set
    End Property

    Public Property Planvariante01Bezeichnung() As String
        Get
            Return myPlanvariante01Bezeichnung
        End Get
        Set(ByVal value As String)
            If value Is Nothing OrElse value.Length = 0 Then Throw New ArgumentNullException("value", "Planvariante01Bezeichnung must be non-empty.")
            myPlanvariante01Bezeichnung = value
        End Set
    End Property

    Public Property Planvariante23() As System.Guid
        Get
            Return myPlanvariante23
        End Get
        Set(ByVal value As System.Guid)
            ' Guarded like Planvariante01, independently of it; the two may hold the same GUID.
            If value.Equals(System.Guid.Empty) Then Throw New ArgumentException("Planvariante23 must not be empty.", "value")
            myPlanvariante23 = value
        End Set
    End Property

    Public Property Planvariante23Bezeichnung() As String
        Get
            Return myPlanvariante23Bezeichnung
        End Get
        Set(ByVal value As String)
            ' Nothing and empty strings both throw, matching the other Bezeichnung setters.
            If value Is Nothing OrElse value.Length = 0 Then Throw New ArgumentNullException("value", "Planvariante23Bezeichnung must be non-empty.")
            myPlanvariante23Bezeichnung = value
        End Set
    End Property

    ' The AnsatzPolicy property determines how database updates of Ansätze
    ' are handled.  See the AnsatzEntryPolicy enumeration.
    Private _AnsatzPolicy As AnsatzEntryPolicy
    Public Property AnsatzPolicy() As AnsatzEntryPolicy
        Get
            Return _AnsatzPolicy
        End Get
        Set(ByVal value As AnsatzEntryPolicy)
            ' No range check: any value, including one cast from an integer outside the
            ' enumeration, is stored as given.
            _AnsatzPolicy = value
        End Set
    End Property

    Public Property ErgebnisAnzeige() As ErgebnisAnzeige
        Get
            Return myErgebnisAnzeige
        End Get
        Set(ByVal value As ErgebnisAnzeige)
            ' Stored without validation, like AnsatzPolicy.
            myErgebnisAnzeige = value
        End Set
    End Property

    Public Property MusterSachbuchteil() As String
        Get
            Return myMusterSachbuchteil.Pattern
        End Get
        Set(ByVal value As String)
            ' The PatternString enforces the width, so for example "123" throws here because
            ' Sachbuchteil allows at most 2 characters.
            myMusterSachbuchteil.Pattern = value
        End Set
    End Property

    Public Property MusterGliederung() As String
        Get
            Return myMusterGliederung.Pattern
        End Get
        Set(ByVal value As String)
            myMusterGliederung.Pattern = value
        End Set
    End Property

    Public Property MusterObjekt() As String
        Get
            Return myMusterObjekt.Pattern
        End Get
        Set(ByVal value As String)
            myMusterObjekt.Pattern = value
        End Set
    End Property

    Public Property MusterGruppierung() As String
        Get
            Return myMusterGruppierung.Pattern
        End Get
        Set(ByVal value As String)
            myMusterGruppierung.Pattern = value
        End Set
    End Property

    Public Property MusterUnterkonto() As String
        Get
            Return myMusterUnterkonto.Pattern
        End Get
        Set(ByVal value As String)
            ' Unterkonto allows the widest mask, six characters, so "12??56" is accepted here but
            ' would throw on any other mask property.
            myMusterUnterkonto.Pattern = value
        End Set
    End Property

    Public Property OrganisatorischeEinheit() As System.Guid
        Get
            Return myOrganisatorischeEinheit
        End Get
        Set(ByVal value As System.Guid)
            ' Accepts Guid.Empty, unlike the Rechtsträger and Planvariante setters.
            myOrganisatorischeEinheit = value
        End Set
    End Property

    Public Property OrganisatorischeEinheitEchtNummer() As String
        Get
            Return myOrganisatorischeEinheitEchtNummer
        End Get
        Set(ByVal value As String)
            ' Nothing is turned into String.Empty, so the getter never returns Nothing.
            If value Is Nothing Then
                myOrganisatorischeEinheitEchtNummer = String.Empty
            Else
                myOrganisatorischeEinheitEchtNummer = value
            End If
        End Set
    End Property

    Public Property MusterKostenstelle() As String
        Get
            Return myMusterKostenstelle.Pattern
        End Get
        Set(ByVal value As String)
            myMusterKostenstelle.Pattern = value
        End Set
    End Property

    Public Property MusterKostentraegerGruppe() As String
        Get
            Return myMusterKostentraegerGruppe.Pattern
        End Get
        Set(ByVal value As String)
            myMusterKostentraegerGruppe.Pattern = value
        End Set
    End Property

    Public Property MusterKostentraeger() As String
        Get
            Return myMusterKostentraeger.Pattern
        End Get
        Set(ByVal value As String)
            myMusterKostentraeger.Pattern = value
        End Set
    End Property

    Public Property Bewirtschafter() As System.Guid
        Get
            Return myBewirtschafter
        End Get
        Set(ByVal value As System.Guid)
            myBewirtschafter = value
        End Set
    End Property

    Public Property BewirtschafterNummer() As Integer
        Get
            Return myBewirtschafterNummer
        End Get
        Set(ByVal value As Integer)
            ' Zero is allowed and is also the default; only negative numbers raise
            ' Utilities.PropertyOutOfRangeException.
            If value < 0 Then Throw New Utilities.PropertyOutOfRangeException("BewirtschafterNummer")
            myBewirtschafterNummer = value
        End Set
    End Property

    Public Property BewirtschafterFullName() As String
        Get
            Return myBewirtschafterFullName
        End Get
        Set(ByVal value As String)
            ' Same normalisation as OrganisatorischeEinheitEchtNummer: Nothing becomes
            ' String.Empty.
            If value Is Nothing Then
                myBewirtschafterFullName = String.Empty
            Else
                myBewirtschafterFullName = value
            End If
        End Set
    End Property

    Public Property Haushaltsvermerk() As System.Guid
        Get
            Return myHaushaltsvermerk
        End Get
        Set(ByVal value As System.Guid)
            myHaushaltsvermerk = value
        End Set
    End Property

    Public Property HaushaltsvermerkNummer() As Integer
        Get
            Return myHaushaltsvermerkNummer
        End Get
        Set(ByVal value As Integer)
            ' Same rule as BewirtschafterNummer: zero is accepted, negative values throw.
            If value < 0 Then Throw New Utilities.PropertyOutOfRangeException("HaushaltsvermerkNummer")
            myHaushaltsvermerkNummer = value
        End Set
    End Property

    Public Property HaushaltsvermerkFullName() As String
        Get
            Return myHaushaltsvermerkFullName
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                myHaushaltsvermerkFullName = String.Empty
            Else
                myHaushaltsvermerkFullName = value
            End If
        End Set
    End Property

    ' anderer HH-Stellen ohne Berechtigung werden dann angezeigt, 
    ' wenn Einstellung aktiviert ist.
    Private _AndereHaushaltsstellenSchreibgeschuetztAnzeigen As Boolean
    Public Property AndereHaushaltsstellenSchreibgeschuetztAnzeigen() As Boolean
        Get
            Return _AndereHaushaltsstellenSchreibgeschuetztAnzeigen
        End Get
        Set(ByVal value As Boolean)
            _AndereHaushaltsstellenSchreibgeschuetztAnzeigen = value
        End Set
    End Property

    Public Property Data() As AnsatzerfassungDataSet
        Get
            Return myData
        End Get
        Set(ByVal value As AnsatzerfassungDataSet)
            ' Nothing is refused, but the previous DataSet is only replaced, not disposed, by this
            ' setter; after Dispose the getter still returns Nothing.
            If value Is Nothing Then Throw New ArgumentNullException("value", "Data must not be Nothing.")
            myData = value
        End Set
    End Property

    Public Property OutgoingComment() As String
        Get
            Return myOutgoingComment
        End Get
        Set(ByVal value As String)
            ' Nothing and an empty string are both stored as String.Empty, so callers can compare
            ' against String.Empty without a Nothing check.
            If String.IsNullOrEmpty(value) Then
                myOutgoingComment = String.Empty
            Else
                myOutgoingComment = value
            End If
        End Set
    End Property

    Public Property IncomingComment() As String
        Get
            Return myIncomingComment
        End Get
        Set(ByVal value As String)
            ' Normalised the same way as OutgoingComment.
            If String.IsNullOrEmpty(value) Then
                myIncomingComment = String.Empty
            Else
                myIncomingComment = value
            End If
        End Set
    End Property

    Public Property Version() As Integer
        Get
            Return myVersion
        End Get
        Set(ByVal value As Integer)
            ' Accepts any number; only CheckVersion decides whether the value is acceptable.
            myVersion = value
        End Set
    End Property

#End Region


#Region "Check File Version"

    Public Sub CheckVersion()
        ' Any version other than 9 throws, including InvalidVersion when Version was never set;
        ' for example, version 8 yields a message naming 8 and the expected 9.
        If myVersion <> NeededVersion Then _
            Throw New ArgumentException(String.Format(CultureInfo.CurrentCulture, _
                "Die gespeicherte Datei kann nicht geladen werden, weil sie die Versionsnummer {0} anstatt wie erwartet {1} trägt.", _
                    myVersion, NeededVersion))
    End Sub

#End Region

#Region "Implementing IDisposable"

    ' So setzt Visual Basic eine Disposable-Klasse um.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Prüfen, ob Dispose() schon früher aufgerufen wurde.
        If Not Me.disposedValue Then
            ' Bereinigung übergeordnetes Objekt
            If disposing Then
                ' DataSet freigeben
                If myData IsNot Nothing Then
                    ' Releases the DataSet only when called through Dispose(); with disposing
                    ' False nothing is freed, though the flag below is still set.
                    myData.Dispose()
                    ' Cleared so a repeated call cannot dispose the DataSet twice; from here on
                    ' Data returns Nothing.
                    myData = Nothing
                End If
            End If

        End If
        ' Set outside the If, so every call marks the object disposed, whatever the value of
        ' disposing.
        Me.disposedValue = True
    End Sub

    ' Diesen Code hinzufügen, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Keinesfalls ändern - fügen Sie Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
        Dispose(True)
        ' Called only after Dispose(True) has run, so finalization is suppressed once cleanup is
        ' done.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
