' Holds one Ansatz entry session, meaning a set of filter criteria plus the AnsatzerfassungSelect
' rows they produce, and moves it between the database and an LZW-compressed XML file. Callers
' build a Store either from criteria or from a file path, then call Load; an empty FileName sends
' both Load and Save to the database, a non-empty one to the file. A database save writes only the
' year-offset 2 and 3 Ansatz and Erlaeuterung values of modified rows, all in one transaction, and
' checks timestamps to detect changes made by other sessions. Subtotal rows can be spliced into
' the same table for display. Save takes them out before writing and puts them back afterwards,
' and every such change goes through the IncludeSubtotalRows setter, which raises the two events
' around it.
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.Compression

Imports System.IO
Imports System.Xml.Serialization

#Region "Enumerations"

''' <summary>
''' Passed unchanged as the last argument of the AnsatzerfassungSelect call in LoadFromDatabase. The
''' short constructor leaves it at ByAnsatz, the zero member, while ToAnsatzEntryFiltering maps a
''' missing value to ByAnsatzAndErgebnis.
''' </summary>
Public Enum AnsatzEntryFiltering
    ByAnsatz
    ByAnsatzAndErgebnis
End Enum

#End Region

#Region "Class Store"

Public Class Store
    Implements IDisposable

#Region "Public Constants"

    ''' <summary>
    ''' Appended to a 15- or 22-character group key to form the HaushaltsstelleNummer shown on a
    ''' subtotal row, so a group key K is displayed as "K gesamt".
    ''' </summary>
    Public Const SubtotalSuffix As String = " gesamt"

#End Region

#Region "Private Data"

    ''' <summary>
    ''' Single container for everything Load fills and SaveToFile serializes: filter criteria,
    ''' looked-up descriptions, version and the dataset. It is created with the Store so the
    ''' constructors can write criteria into it before any load.
    ''' </summary>
    Private myAnsatzerfassungData As New AnsatzerfassungData
    ''' <summary>
    ''' Set True only at the end of a successful LoadFromDatabase or LoadFromFile; nothing in this
    ''' class resets it.
    ''' </summary>
    Private myWasDataLoaded As Boolean
    ''' <summary>
    ''' Empty means online: Load, Save and IsOnline all branch on its length. Only the file
    ''' constructor and the FileName setter write it, and the setter turns Nothing into empty.
    ''' </summary>
    Private myFileName As String = String.Empty
    ''' <summary>
    ''' Mirrors whether subtotal rows are in the table right now; it changes only inside the
    ''' IncludeSubtotalRows setter, after the rows were added or removed.
    ''' </summary>
    Private myIncludeSubtotalRows As Boolean
    ''' <summary>
    ''' Rows that take part in subtotals. AddSubtotalRows skips any table row not found in this
    ''' view, and subtotals cannot be switched on while it is Nothing.
    ''' </summary>
    Private mySubtotalView As DataView

    ''' <summary>
    ''' This field and the next are only forwarded to the stored procedure. They are not part of
    ''' AnsatzerfassungData, so SaveToFile does not write them and LoadFromFile does not restore
    ''' them.
    ''' </summary>
    Private mySummarizeToUnterkonto000000 As Boolean
    Private myAnsatzEntryFiltering As AnsatzEntryFiltering

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised before subtotal rows are inserted or removed, so listeners can react before the table
    ''' changes.
    ''' </summary>
    Public Event IncludeSubtotalRowsChanging As EventHandler

    Protected Sub OnIncludeSubtotalRowsChanging()
        RaiseEvent IncludeSubtotalRowsChanging(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Raised after the rows have changed, when IncludeSubtotalRows already returns the new value.
    ''' </summary>
    Public Event IncludeSubtotalRowsChanged As EventHandler

    Protected Sub OnIncludeSubtotalRowsChanged()
        RaiseEvent IncludeSubtotalRowsChanged(Me, EventArgs.Empty)
    End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Sets every filter criterion for a database load; nothing is queried until Load.
    ''' FillWildcards then pads the Muster patterns with '?', so a pattern that is Nothing or too
    ''' short still has its full width.
    ''' </summary>
    Public Sub New(ByVal rechtstraeger As Guid, ByVal startjahr As Integer, _
    ByVal planvariante01 As Guid, ByVal planvariante23 As Guid, _
    ByVal ansatzPolicy As AnsatzEntryPolicy, _
    ByVal ergebnisAnzeige As ErgebnisAnzeige, _
    ByVal outgoingComment As String, _
    ByVal incomingComment As String, _
    ByVal musterSachbuchteil As String, _
    ByVal musterGliederung As String, _
    ByVal musterObjekt As String, _
    ByVal musterGruppierung As String, _
    ByVal musterUnterkonto As String, _
    ByVal organisatorischeEinheit As Guid, _
    ByVal musterKostenstelle As String, _
    ByVal musterKostentraegerGruppe As String, _
    ByVal musterKostentraeger As String, _
    ByVal bewirtschafter As Guid, _
    ByVal andereHaushaltsstellenSchreibgeschuetztAnzeigen As Boolean, _
    ByVal haushaltsvermerk As Guid, _
    ByVal summarizeToUnterkonto000000 As Boolean, _
    ByVal ansatzFiltering As AnsatzEntryFiltering)

        With myAnsatzerfassungData
            .Rechtstraeger = rechtstraeger
            .Startjahr = startjahr
            .Planvariante01 = planvariante01
            .Planvariante23 = planvariante23
            .AnsatzPolicy = ansatzPolicy
            .ErgebnisAnzeige = ergebnisAnzeige
            .OutgoingComment = outgoingComment
            .IncomingComment = incomingComment
            .MusterSachbuchteil = musterSachbuchteil
            .MusterGliederung = musterGliederung
            .MusterObjekt = musterObjekt
            .MusterGruppierung = musterGruppierung
            .MusterUnterkonto = musterUnterkonto
            .OrganisatorischeEinheit = organisatorischeEinheit
            .MusterKostenstelle = musterKostenstelle
            .MusterKostentraegerGruppe = musterKostentraegerGruppe
            .MusterKostentraeger = musterKostentraeger
            .Bewirtschafter = bewirtschafter
            .Haushaltsvermerk = haushaltsvermerk
            .AndereHaushaltsstellenSchreibgeschuetztAnzeigen = andereHaushaltsstellenSchreibgeschuetztAnzeigen

            ' Although these two assignments sit inside the With block, they set fields of the
            ' Store, not of myAnsatzerfassungData.
            mySummarizeToUnterkonto000000 = summarizeToUnterkonto000000

            myAnsatzEntryFiltering = ansatzFiltering
        End With

        FillWildcards()
    End Sub

    ''' <summary>
    ''' Minimal variant. The comments stay unset, the optional Guids stay Guid.Empty and are later
    ''' sent as DBNull, summarizing is off and filtering is ByAnsatz. Every Muster pattern starts as
    ''' Nothing and FillWildcards turns it into all wildcards, so MusterUnterkonto becomes "??????".
    ''' </summary>
    Public Sub New(ByVal rechtstraeger As Guid, ByVal startjahr As Integer, _
    ByVal planvariante01 As Guid, ByVal planvariante23 As Guid, _
    ByVal ansatzPolicy As AnsatzEntryPolicy, _
    ByVal ergebnisAnzeige As ErgebnisAnzeige)

        With myAnsatzerfassungData
            .Rechtstraeger = rechtstraeger
            .Startjahr = startjahr
            .Planvariante01 = planvariante01
            .Planvariante23 = planvariante23
            .AnsatzPolicy = ansatzPolicy
            .ErgebnisAnzeige = ergebnisAnzeige
        End With

        FillWildcards()
    End Sub

    ''' <summary>
    ''' Prepares an offline session: the file is only checked for existence here and is read by
    ''' Load. Nothing and an empty name both raise ArgumentNullException.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        MyBase.New()

        If fileName Is Nothing OrElse fileName.Length = 0 Then
            Throw New ArgumentNullException("fileName")
        End If
        If Not File.Exists(fileName) Then
            Throw New ArgumentException(String.Format(System.Globalization.CultureInfo.CurrentCulture, "Die Datei {0} existiert nicht.", fileName))
        End If

        myFileName = fileName
    End Sub

#End Region

#Region "Persistence"

    ''' <summary>
    ''' Runs the AnsatzerfassungSelect procedure with the stored criteria. Because da.Data points at
    ''' the existing dataset, the rows are filled into it in place. Afterwards display texts are
    ''' resolved for the chosen Guids.
    ''' </summary>
    Private Sub LoadFromDatabase()
        Dim da As New DataAccessor(DefaultObjects.DBFactory, _
            DefaultObjects.ApplicationDescription.Database.Procedures("AnsatzerfassungSelect"))

        da.Data = myAnsatzerfassungData.Data
        ' Allows the procedure up to 1200 seconds, that is 20 minutes.
        da.CommandTimeoutSeconds = 1200

        With myAnsatzerfassungData
            ' The leading False is passed straight to LoadData. OrganisatorischeEinheit,
            ' Bewirtschafter and Haushaltsvermerk count as not selected when they equal
            ' Guid.Empty, and are then sent as DBNull instead of a Guid.
            da.LoadData( _
                False, _
             .Rechtstraeger, _
             .Startjahr, _
             .Planvariante01, _
             Planvariante23, _
             .AnsatzPolicy, _
             .ErgebnisAnzeige, _
             .MusterSachbuchteil, _
             .MusterGliederung, _
             .MusterObjekt, _
             .MusterGruppierung, _
             .MusterUnterkonto, _
             IIf(.OrganisatorischeEinheit.Equals(Guid.Empty), _
                   DBNull.Value, _
                   .OrganisatorischeEinheit), _
             .MusterKostenstelle, _
             .MusterKostentraegerGruppe, _
             .MusterKostentraeger, _
             IIf(.Bewirtschafter.Equals(Guid.Empty), _
                   DBNull.Value, _
                   .Bewirtschafter), _
             .AndereHaushaltsstellenSchreibgeschuetztAnzeigen, _
             IIf(.Haushaltsvermerk.Equals(Guid.Empty), _
                   DBNull.Value, _
                   .Haushaltsvermerk), _
              mySummarizeToUnterkonto000000, _
              myAnsatzEntryFiltering)

            ' OrganisatorischeEinheitEchtNummer is the row description of the chosen unit, or
            ' empty when no unit is chosen.
            If .OrganisatorischeEinheit.Equals(Guid.Empty) Then
                .OrganisatorischeEinheitEchtNummer = String.Empty
            Else
                .OrganisatorischeEinheitEchtNummer = _
                    DefaultObjects.ApplicationDescription.Database.Tables("OrganisatorischeEinheit").RowDescription(.OrganisatorischeEinheit)
            End If
        End With
        ' Descriptions for Rechtstraeger, Planvariante01 and Planvariante23 are looked up on every
        ' database load and end up in the file on the next SaveToFile.
        With DefaultObjects.ApplicationDescription.Database
            myAnsatzerfassungData.RechtstraegerBezeichnung = .Tables("Rechtstraeger").RowDescription(myAnsatzerfassungData.Rechtstraeger)
            myAnsatzerfassungData.Planvariante01Bezeichnung = .Tables("Planvariante").RowDescription(myAnsatzerfassungData.Planvariante01)
            myAnsatzerfassungData.Planvariante23Bezeichnung = .Tables("Planvariante").RowDescription(myAnsatzerfassungData.Planvariante23)

            ' With a Bewirtschafter selected, its Nummer is read from its row, and if a
            ' Verantwortlicher is linked, the name is built as "Vorname Nachname". Trim drops the
            ' joining space when one of the two parts is empty. Without a Bewirtschafter,
            ' BewirtschafterNummer keeps its value, and BewirtschafterTitel shows nothing while
            ' that value is 0.
            If myAnsatzerfassungData.Bewirtschafter <> Guid.Empty Then
                Dim bewirtschafterRow As DataRow = _
                    (New TableAccessor("Bewirtschafter")).FindRow(myAnsatzerfassungData.Bewirtschafter)
                myAnsatzerfassungData.BewirtschafterNummer = CInt(bewirtschafterRow("Nummer"))
                Dim verantwortlicherId As Object = bewirtschafterRow("Verantwortlicher")
                If Not Convert.IsDBNull(verantwortlicherId) Then
                    Dim verantwortlicherRow As DataRow = _
                        (New TableAccessor("Verantwortlicher")).FindRow(CType(verantwortlicherId, System.Guid))
                    myAnsatzerfassungData.BewirtschafterFullName = _
                        (verantwortlicherRow("Vorname").ToString & " " & verantwortlicherRow("Nachname").ToString).Trim
                End If
            End If
        End With

        ' Stamps the current format version; SaveToFile writes it and LoadFromFile passes it
        ' through CheckVersion.
        myAnsatzerfassungData.Version = AnsatzerfassungData.NeededVersion
        myWasDataLoaded = True
    End Sub

    ''' <summary>
    ''' Reads the file as XML through an LZW-decompressing stream and checks its version. It then
    ''' copies every field into the existing AnsatzerfassungData instead of replacing the object, so
    ''' the dataset already handed out through Data stays the same instance. The attribute only
    ''' silences a code-analysis rule about the nested Using blocks.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")> _
    Private Sub LoadFromFile()
        Using fs As New FileStream(myFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Using df As New LzwDecompressingStream(fs)
                Using sr As New StreamReader(df)
                    Dim ser As New XmlSerializer(GetType(AnsatzerfassungData))
                    Dim loadedAnsatzerfassungData As AnsatzerfassungData = CType(ser.Deserialize(sr), AnsatzerfassungData)
                    ' CheckVersion runs before anything is copied, so if it throws, the current
                    ' data is still as it was.
                    loadedAnsatzerfassungData.CheckVersion()

                    With myAnsatzerfassungData
                        .Rechtstraeger = loadedAnsatzerfassungData.Rechtstraeger
                        .RechtstraegerBezeichnung = loadedAnsatzerfassungData.RechtstraegerBezeichnung
                        .Startjahr = loadedAnsatzerfassungData.Startjahr

                        .Planvariante01 = loadedAnsatzerfassungData.Planvariante01
                        .Planvariante01Bezeichnung = loadedAnsatzerfassungData.Planvariante01Bezeichnung
                        .Planvariante23 = loadedAnsatzerfassungData.Planvariante23
                        .Planvariante23Bezeichnung = loadedAnsatzerfassungData.Planvariante23Bezeichnung

                        .AnsatzPolicy = loadedAnsatzerfassungData.AnsatzPolicy
                        .OutgoingComment = loadedAnsatzerfassungData.OutgoingComment
                        .IncomingComment = loadedAnsatzerfassungData.IncomingComment
                        .ErgebnisAnzeige = loadedAnsatzerfassungData.ErgebnisAnzeige

                        .MusterSachbuchteil = loadedAnsatzerfassungData.MusterSachbuchteil
                        .MusterGliederung = loadedAnsatzerfassungData.MusterGliederung
                        .MusterObjekt = loadedAnsatzerfassungData.MusterObjekt
                        .MusterGruppierung = loadedAnsatzerfassungData.MusterGruppierung
                        .MusterUnterkonto = loadedAnsatzerfassungData.MusterUnterkonto

                        .Bewirtschafter = loadedAnsatzerfassungData.Bewirtschafter
                        .BewirtschafterNummer = loadedAnsatzerfassungData.BewirtschafterNummer
                        .BewirtschafterFullName = loadedAnsatzerfassungData.BewirtschafterFullName

                        .Haushaltsvermerk = loadedAnsatzerfassungData.Haushaltsvermerk
                        .HaushaltsvermerkNummer = loadedAnsatzerfassungData.HaushaltsvermerkNummer
                        .HaushaltsvermerkFullName = loadedAnsatzerfassungData.HaushaltsvermerkFullName

                        .AndereHaushaltsstellenSchreibgeschuetztAnzeigen = loadedAnsatzerfassungData.AndereHaushaltsstellenSchreibgeschuetztAnzeigen

                        .MusterKostenstelle = loadedAnsatzerfassungData.MusterKostenstelle
                        .MusterKostentraegerGruppe = loadedAnsatzerfassungData.MusterKostentraegerGruppe
                        .MusterKostentraeger = loadedAnsatzerfassungData.MusterKostentraeger

                        .OrganisatorischeEinheit = loadedAnsatzerfassungData.OrganisatorischeEinheit
                        .OrganisatorischeEinheitEchtNummer = loadedAnsatzerfassungData.OrganisatorischeEinheitEchtNummer

                        .Version = loadedAnsatzerfassungData.Version
                        ' copy the data

                        Dim ansatzTable As AnsatzerfassungDataSet.AnsatzerfassungSelectDataTable = .Data.AnsatzerfassungSelect
                        ' Clearing first keeps rows from an earlier load out of the result.
                        ansatzTable.Rows.Clear()
                        For Each row As DataRow In loadedAnsatzerfassungData.Data.AnsatzerfassungSelect.Rows
                            ' ImportRow keeps each deserialized row's state and original values.
                            ' SaveToDatabase relies on that state to find the rows that were
                            ' modified.
                            ansatzTable.ImportRow(row)
                        Next
                    End With

                    ' The flag is set only after all rows were imported.
                    myWasDataLoaded = True
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Compares two timestamp arrays byte by byte; arrays of different length are unequal. For
    ''' example, {1,2} against {1,2} gives True, and {1,2} against {1,2,0} gives False.
    ''' </summary>
    Private Shared Function TimestampEqual(ByVal ts1() As Byte, ByVal ts2() As Byte) As Boolean
        If ts1.Length <> ts2.Length Then
            Return False
        Else
            For i As Integer = 0 To ts1.Length - 1
                If ts1(i) <> ts2(i) Then
                    Return False
                End If
            Next i
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes one year of one edited row. yearOffset selects the column set and the target year
    ''' Startjahr + yearOffset; offset 2 uses Ansatz2, Ansatz2ID, Ansatz2TS, Erlaeuterung2,
    ''' Erlaeuterung2ID and Erlaeuterung2TS. Ansatz records are matched by Haushaltsstelle, Jahr and
    ''' Planvariante23, Erlaeuterung records by Haushaltsstelle and Jahr only. After an insert or
    ''' update, the row's ID and TS columns hold the database's new values, so the next save
    ''' compares against those.
    ''' </summary>
    Private Sub SaveToDatabase(ByVal row As DataRow, _
                               ByVal ansatzAccessor As TableAccessor, _
                               ByVal erlaeuterungAccessor As TableAccessor, _
                               ByVal trn As IDbTransaction, _
                               ByVal yearOffset As Integer)
        Dim ansatzColumnName As String = "Ansatz" & yearOffset.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Dim ansatzKeyColumnName As String = ansatzColumnName & "ID"
        Dim ansatzTimestampColumnName As String = ansatzColumnName & "TS"

        Dim erlaeuterungColumnName As String = "Erlaeuterung" & yearOffset.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Dim erlaeuterungKeyColumnName As String = erlaeuterungColumnName & "ID"
        Dim erlaeuterungTimestampColumnName As String = erlaeuterungColumnName & "TS"

        Dim jahr As Integer = Startjahr + yearOffset

        Try
            'The following section handles Ansatz
            If Convert.IsDBNull(row(ansatzKeyColumnName)) Then
                ' No ID yet but a value entered: look inside the transaction for a record that
                ' another session may have created for the same key. With no ID and a null value,
                ' nothing needs writing.
                If Not Convert.IsDBNull(row(ansatzColumnName)) Then
                    Dim rowsFromDB As DataTable = _
                        DefaultObjects.ApplicationDescription.Database.Tables("Ansatz").FindRows( _
                            trn, _
                            New String() {"Haushaltsstelle", "Jahr", "Planvariante"}, _
                            New Object() {row("HaushaltsstelleID"), jahr, Planvariante23}, _
                            1, _
                            False)
                    ' Insert path: the accessor is cleared so it saves only this new row. The
                    ' generated ID and a copy of the TS go back into the edited row.
                    If rowsFromDB.Rows.Count = 0 Then
                        'New column
                        ansatzAccessor.ClearData()
                        Dim newAnsatzRow As DataRow = ansatzAccessor.AddNewRow()
                        newAnsatzRow("Haushaltsstelle") = row("HaushaltsstelleID")
                        newAnsatzRow("Jahr") = jahr
                        newAnsatzRow("Planvariante") = Planvariante23
                        newAnsatzRow("Ansatz") = row(ansatzColumnName)
                        ansatzAccessor.SaveData(trn, True)
                        row(ansatzKeyColumnName) = newAnsatzRow("ID")
                        ' Cloning gives the edited row its own array, separate from the one in the
                        ' accessor's row.
                        row(ansatzTimestampColumnName) = CType(newAnsatzRow("TS"), Byte()).Clone()
                    Else
                        ' A record already exists. An equal amount is accepted without writing
                        ' anything; any other amount aborts, and the message shows the stored
                        ' value.
                        Dim oldAnsatz As Decimal = DirectCast(rowsFromDB.Rows(0)("AnsatzAnsatz"), Decimal)
                        ' The comparison is numeric, so 5 and 5.00 count as the same amount.
                        If Convert.ToDecimal(row(ansatzColumnName), System.Globalization.CultureInfo.CurrentCulture) <> oldAnsatz Then
                            Throw New AnsatzerfassungException(String.Format(System.Globalization.CultureInfo.CurrentCulture, _
                                "Seit dem Laden der Daten bzw. der Erstellung der Offline-Datei ist ein anderer Ansatz in Höhe {0:N2} gespeichert worden.", oldAnsatz))
                        End If
                    End If
                End If
            Else
                ' Known ID: reload that record inside the transaction. Zero rows means it was
                ' deleted in the meantime, which is an error only if this row still holds a value.
                If ansatzAccessor.LoadData(trn, False, row(ansatzKeyColumnName)) = 0 Then
                    'Dataset empty
                    If Not Convert.IsDBNull(row(ansatzColumnName)) Then
                        Throw New AnsatzerfassungException(String.Format(System.Globalization.CultureInfo.CurrentCulture, _
                            "Die Änderungen können nicht gespeichert werden, weil der Ansatz {0} der Haushaltsstelle {1} zwischenzeitlich von Anderen gelöscht wurde. Löschen Sie den Ansatz ggf. bitte auch in dieser Ansatzerfassung.", _
                           jahr, row("HaushaltsstelleNummer")))
                    End If
                Else
                    'Row exists
                    If Not ansatzAccessor.Data.Tables(0).Rows(0)("Ansatz").Equals(row(ansatzColumnName)) Then
                        ' The stored amount differs from the row's. If the value was cleared, the
                        ' record is deleted and the ID forgotten. A new value is written only
                        ' while the stored TS still equals the one loaded with the row; otherwise
                        ' another session changed the record and the save aborts.
                        If Convert.IsDBNull(row(ansatzColumnName)) Then
                            ansatzAccessor.Data.Tables(0).Rows(0).Delete()
                            ansatzAccessor.SaveData(trn)
                            row(ansatzKeyColumnName) = DBNull.Value
                        ElseIf TimestampEqual(CType(ansatzAccessor.Data.Tables(0).Rows(0)("TS"), Byte()), CType(row(ansatzTimestampColumnName), Byte())) Then
                            ansatzAccessor.Data.Tables(0).Rows(0)("Ansatz") = row(ansatzColumnName)
                            ansatzAccessor.SaveData(trn, True)
                            Dim newTimestamp As Byte() = CType(ansatzAccessor.Data.Tables(0).Rows(0)("TS"), Byte())
                            ' Copies the new timestamp into the row's existing TS array in place
                            ' instead of assigning a new array. That is why the caller's snapshot
                            ' of the key columns holds clones.
                            Array.Copy(newTimestamp, CType(row(ansatzTimestampColumnName), Byte()), newTimestamp.Length)
                        Else
                            Throw New AnsatzerfassungException(String.Format(System.Globalization.CultureInfo.CurrentCulture, _
                                "Die Änderungen können nicht gespeichert werden, weil der Ansatz {0} der Haushaltsstelle {1} zwischenzeitlich von Anderen geändert wurde.", jahr, row("HaushaltsstelleNummer")))
                        End If
                    End If
                End If
            End If
            'this code section handles Erlaeuterung
            If Convert.IsDBNull(row(erlaeuterungKeyColumnName)) Then
                ' ToString turns DBNull into an empty string, so null text and empty text both
                ' count as no Erlaeuterung.
                If row(erlaeuterungColumnName).ToString.Length > 0 Then
                    Dim erlaeuterungIDs() As Guid
                    erlaeuterungIDs = DefaultObjects.ApplicationDescription.Database.Tables("HaushaltsstellenErlaeuterung").FindPrimaryKeys( _
                        trn, _
                        New String() {"Haushaltsstelle", "Jahr"}, _
                        New Object() {row("HaushaltsstelleID"), jahr}, _
                        1, _
                        False)
                    ' An empty key array means no Erlaeuterung exists yet for this Haushaltsstelle
                    ' and year.
                    If erlaeuterungIDs.Length = 0 Then
                        'New erlaeuterung
                        erlaeuterungAccessor.ClearData()
                        Dim newErlaeuterungRow As DataRow = erlaeuterungAccessor.AddNewRow()
                        newErlaeuterungRow("Haushaltsstelle") = row("HaushaltsstelleID")
                        newErlaeuterungRow("Jahr") = jahr
                        newErlaeuterungRow("Erlaeuterung") = row(erlaeuterungColumnName)
                        erlaeuterungAccessor.SaveData(trn, True)
                        row(erlaeuterungKeyColumnName) = newErlaeuterungRow("ID")
                        row(erlaeuterungTimestampColumnName) = CType(newErlaeuterungRow("TS"), Byte()).Clone()
                    Else
                        ' A record already exists. Identical text is accepted without writing;
                        ' different text aborts, and the message shows the stored text.
                        Dim oldErlaeuterungRow As DataRow = erlaeuterungAccessor.FindRow(trn, erlaeuterungIDs(0))
                        If row(erlaeuterungColumnName).ToString <> oldErlaeuterungRow("Erlaeuterung").ToString Then
                            Throw New AnsatzerfassungException(String.Format( _
                                "Seit dem Laden der Daten bzw. der Erstellung der Offline-Datei ist eine andere Erläuterung gespeichert worden:{0}{0}{1}", System.Environment.NewLine, oldErlaeuterungRow("Erlaeuterung")))
                        End If
                    End If
                End If
            Else
                ' Known ID: a missing record is an error only when the row still has text.
                Dim erlaeuterungRow As DataRow = erlaeuterungAccessor.FindRow(trn, row(erlaeuterungKeyColumnName))
                If erlaeuterungRow Is Nothing Then
                    If row(erlaeuterungColumnName).ToString.Length > 0 Then
                        Throw New AnsatzerfassungException(String.Format( _
                            "Die Änderungen können nicht gespeichert werden, weil die Erläuterung {0} der Haushaltsstelle {1} zwischenzeitlich von Anderen gelöscht wurde. Löschen Sie die Erläuterung ggf. bitte auch in dieser Ansatzerfassung.", _
                           jahr, row("HaushaltsstelleNummer")))
                    End If
                Else
                    ' Texts are compared as strings, so DBNull and empty are equal. Emptied text
                    ' deletes the record; changed text is written only while the timestamps match.
                    If erlaeuterungRow("Erlaeuterung").ToString <> row(erlaeuterungColumnName).ToString Then
                        If row(erlaeuterungColumnName).ToString.Length = 0 Then
                            erlaeuterungRow.Delete()
                            erlaeuterungAccessor.SaveData(trn)
                            row(erlaeuterungKeyColumnName) = DBNull.Value
                        ElseIf TimestampEqual(CType(erlaeuterungRow("TS"), Byte()), CType(row(erlaeuterungTimestampColumnName), Byte())) Then
                            erlaeuterungRow("Erlaeuterung") = row(erlaeuterungColumnName)
                            erlaeuterungAccessor.SaveData(trn, True)
                            ' Here the timestamp column gets a new cloned array, whereas the
                            ' Ansatz branch copies into the existing one.
                            row(erlaeuterungTimestampColumnName) = CType(erlaeuterungRow("TS"), Byte()).Clone()
                        Else
                            Throw New AnsatzerfassungException(String.Format( _
                                "Die Änderungen können nicht gespeichert werden, weil die Erläuterung {0} der Haushaltsstelle {1} zwischenzeitlich von Anderen geändert wurden.", _
                               jahr, row("HaushaltsstelleNummer")))
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Every failure for this year, including the AnsatzerfassungExceptions thrown above,
            ' is wrapped again with the year and HaushaltsstelleNummer, and the original becomes
            ' the inner exception.
            Throw New AnsatzerfassungException(String.Format(System.Globalization.CultureInfo.CurrentCulture, _
               "Die Änderungen für Jahr {0} der Haushaltsstelle {1} konnten wegen des folgenden Fehlers nicht gespeichert werden: {2}", _
             jahr, row("HaushaltsstelleNummer"), ex.Message), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Saves every row whose state is ModifiedCurrent in one transaction, calling the per-year
    ''' overload for offsets 2 and 3. Added or deleted table rows are not visited. The connection is
    ''' closed whether the save succeeds or fails.
    ''' </summary>
    Private Sub SaveToDatabase()
        Dim c As IDbConnection = DefaultObjects.DBFactory.CreateConnection()
        c.Open()
        Try
            Dim t As IDbTransaction = c.BeginTransaction()
            ' Key and timestamp columns as they were before this save, so a rollback can put
            ' them back into the rows.
            Dim keyColumns As String() = {"Ansatz2ID", "Ansatz2TS", "Erlaeuterung2ID", "Erlaeuterung2TS", _
                                          "Ansatz3ID", "Ansatz3TS", "Erlaeuterung3ID", "Erlaeuterung3TS"}
            Dim savedRows As New System.Collections.Generic.List(Of DataRow)
            Dim savedKeys As New System.Collections.Generic.List(Of Object())
            Try
                Dim ansatzAccessor As New TableAccessor("Ansatz")
                Dim erlaeuterungAccessor As New TableAccessor("HaushaltsstellenErlaeuterung")

                ' Lists only rows changed since the last AcceptChanges. Subtotal rows are not
                ' among them, because Save switches subtotals off first.
                Using dv As New DataView(Data.AnsatzerfassungSelect, String.Empty, String.Empty, DataViewRowState.ModifiedCurrent)
                    For Each rv As DataRowView In dv
                        ' Snapshot of this row's ID and TS values, taken before the row is saved.
                        ' Byte arrays are cloned because the Ansatz update copies new timestamps
                        ' into the existing array, which would otherwise change the snapshot too.
                        Dim keyValues(keyColumns.Length - 1) As Object
                        For i As Integer = 0 To keyColumns.Length - 1
                            Dim value As Object = rv.Row(keyColumns(i))
                            Dim bytes As Byte() = TryCast(value, Byte())
                            If bytes IsNot Nothing Then
                                value = bytes.Clone()
                            End If
                            keyValues(i) = value
                        Next i
                        ' The row is recorded before its save starts, so a failure halfway through
                        ' that row is also restored.
                        savedRows.Add(rv.Row)
                        savedKeys.Add(keyValues)
                        SaveToDatabase(rv.Row, ansatzAccessor, erlaeuterungAccessor, t, 2)
                        SaveToDatabase(rv.Row, ansatzAccessor, erlaeuterungAccessor, t, 3)
                    Next rv
                End Using

                ' AcceptChanges runs before Commit, so saved rows lose their modified state and
                ' the next Save does not send them again.
                Data.AcceptChanges()

                t.Commit()
            Catch
                ' Any failure rolls back all rows of this save, including records already
                ' inserted for earlier rows. The rows get back their previous keys and
                ' timestamps.
                t.Rollback()
                ' Puts the captured values back row by row. Rows after the failing one were never
                ' snapshotted and never written.
                For r As Integer = 0 To savedRows.Count - 1
                    For i As Integer = 0 To keyColumns.Length - 1
                        savedRows(r)(keyColumns(i)) = savedKeys(r)(i)
                    Next i
                Next r
                ' After restoring, the original exception is rethrown unchanged.
                Throw
            End Try
        Finally
            c.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Serializes the whole AnsatzerfassungData, criteria and dataset, as XML through an
    ''' LZW-compressing stream. FileMode.Create overwrites an existing file.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")> _
    Private Sub SaveToFile()
        Using fs As New FileStream(myFileName, FileMode.Create)
            Using df As New LzwCompressingStream(fs)
                Using sr As New StreamWriter(df)
                    Dim ser As New XmlSerializer(GetType(AnsatzerfassungData))
                    ser.Serialize(sr, myAnsatzerfassungData)
                End Using
            End Using
        End Using
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Right-pads with '?' up to length; Nothing first becomes empty, and longer strings are kept
    ''' as they are. For example, "12" with length 4 gives "12??", Nothing with length 6 gives
    ''' "??????", and "12345" with length 4 stays "12345".
    ''' </summary>
    Private Shared Sub FillWildcards(ByRef s As String, ByVal length As Integer)
        If s Is Nothing Then
            s = String.Empty
        End If
        If s.Length < length Then
            s = s & New String("?"c, length - s.Length)
        End If
    End Sub

    ''' <summary>
    ''' Pads the Muster patterns to widths 2, 4, 2, 4 and 6, then 2 each for MusterKostenstelle,
    ''' MusterKostentraegerGruppe and MusterKostentraeger. Passing a property ByRef makes VB copy
    ''' the padded value back into it.
    ''' </summary>
    Private Sub FillWildcards()
        FillWildcards(myAnsatzerfassungData.MusterSachbuchteil, 2)
        FillWildcards(myAnsatzerfassungData.MusterGliederung, 4)
        FillWildcards(myAnsatzerfassungData.MusterObjekt, 2)
        FillWildcards(myAnsatzerfassungData.MusterGruppierung, 4)
        FillWildcards(myAnsatzerfassungData.MusterUnterkonto, 6)
        FillWildcards(myAnsatzerfassungData.MusterKostenstelle, 2)
        FillWildcards(myAnsatzerfassungData.MusterKostentraegerGruppe, 2)
        FillWildcards(myAnsatzerfassungData.MusterKostentraeger, 2)
    End Sub

    ''' <summary>
    ''' Adds the row's amounts to the running subtotal of its group, first inserting a new subtotal
    ''' row when groupName differs from lastGroupName. lastGroupName, lastGroupRow and rowIndex are
    ''' ByRef, so the caller keeps the open group across rows and its loop index stays on row after
    ''' an insert.
    ''' </summary>
    Private Sub CheckSubtotal(ByVal row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow, _
                              ByVal useUnterkonto As Boolean, _
                              ByVal groupName As String, _
                              ByRef lastGroupName As String, _
                              ByRef lastGroupRow As AnsatzerfassungDataSet.AnsatzerfassungSelectRow, _
                              ByRef rowIndex As Integer)
        If groupName <> lastGroupName Then
            With myAnsatzerfassungData.Data.AnsatzerfassungSelect.Rows
                Dim unterkontoNummer As String
                If useUnterkonto Then
                    unterkontoNummer = row.UnterkontoNummer
                Else
                    unterkontoNummer = String.Empty
                End If
                ' Add builds a typed row from the value array. Removing it again leaves a detached
                ' row, which InsertAt then places at rowIndex, ahead of the row that opened the
                ' group.
                lastGroupRow = CType(.Add(New Object() {row.HaushaltsstelleID, groupName, unterkontoNummer, _
                    DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, _
                    0, 0, 0, 0, 0, 0, Guid.Empty, Nothing, Guid.Empty, Nothing, 0, True}), AnsatzerfassungDataSet.AnsatzerfassungSelectRow)
                .RemoveAt(.Count - 1)
                lastGroupRow.HaushaltsstelleID = row.HaushaltsstelleID
                ' The displayed number is the group key plus SubtotalSuffix. The explicit
                ' assignments here leave HaushaltsstelleBezeichnung alone; that column is what
                ' IsSubtotal checks.
                lastGroupRow.HaushaltsstelleNummer = groupName & SubtotalSuffix
                lastGroupRow.UnterkontoNummer = unterkontoNummer
                lastGroupRow.Ansatz0 = 0D
                lastGroupRow.Ansatz1 = 0D
                lastGroupRow.Ansatz2 = 0D
                lastGroupRow.Ansatz3 = 0D
                lastGroupRow.Ergebnis0 = 0D
                lastGroupRow.Ergebnis1 = 0D
                lastGroupRow.Vorzeichen = 0
                lastGroupRow.IsReadOnly = True
                .InsertAt(lastGroupRow, rowIndex)
                ' The insert moved row down by one. Incrementing keeps rowIndex on it, so a second
                ' call inserts its subtotal between the first subtotal and the row.
                rowIndex += 1
            End With
            lastGroupName = groupName
        End If

        ' Null amounts are skipped, so a group whose rows all lack a value keeps the 0 set above.
        If Not row.IsAnsatz0Null Then
            lastGroupRow.Ansatz0 += row.Ansatz0
        End If
        If Not row.IsAnsatz1Null Then
            lastGroupRow.Ansatz1 += row.Ansatz1
        End If
        If Not row.IsAnsatz2Null Then
            lastGroupRow.Ansatz2 += row.Ansatz2
        End If
        If Not row.IsAnsatz3Null Then
            lastGroupRow.Ansatz3 += row.Ansatz3
        End If
        If Not row.IsErgebnis0Null Then
            lastGroupRow.Ergebnis0 += row.Ergebnis0
        End If
        If Not row.IsErgebnis1Null Then
            lastGroupRow.Ergebnis1 += row.Ergebnis1
        End If
    End Sub

    ''' <summary>
    ''' Walks the table once and, for each row found in SubtotalView, updates two group levels: the
    ''' first 15 characters of HaushaltsstelleNummer, and that prefix with its Unterkonto part.
    ''' CheckSubtotal starts a new subtotal only when the key changes, so each group's rows must be
    ''' adjacent in the table; otherwise one group gets several subtotal rows. For example, rows A1,
    ''' A2 and B1 with one Unterkonto each end up as A subtotal, A Unterkonto subtotal, A1, A2, B
    ''' subtotal, B Unterkonto subtotal, B1.
    ''' </summary>
    Private Sub AddSubtotalRows()
        Dim lastSbGldObjGrp As String = String.Empty
        Dim lastSbGldObjGrpUk As String = String.Empty
        Dim rowIndex As Integer
        Dim lastSbGldObjGrpRow As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = Nothing
        Dim lastSbGldObjGrpUkRow As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = Nothing

        ' Ansatz0, Ansatz1, Ergebnis0 and Ergebnis1 are normally read-only, but the subtotal sums
        ' must be written into them, so they are unlocked while this runs.
        SetPastAmountColumnsReadOnly(False)
        rowIndex = 0
        ' A While loop is used because the row count grows as subtotal rows are inserted.
        While rowIndex < myAnsatzerfassungData.Data.AnsatzerfassungSelect.Rows.Count
            Dim row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = _
                CType(myAnsatzerfassungData.Data.AnsatzerfassungSelect.Rows(rowIndex), AnsatzerfassungDataSet.AnsatzerfassungSelectRow)
            ' Linear search of the view for this exact row object; a row not in the view gets no
            ' subtotal.
            For Each rv As DataRowView In mySubtotalView
                If rv.Row Is row Then
                    CheckSubtotal(row, False, GetSbGldObjGrp(row), lastSbGldObjGrp, lastSbGldObjGrpRow, rowIndex)
                    CheckSubtotal(row, True, GetSbGldObjGrpUk(row), lastSbGldObjGrpUk, lastSbGldObjGrpUkRow, rowIndex)
                    Exit For
                End If
            Next rv
            rowIndex += 1
        End While
        SetPastAmountColumnsReadOnly(True)
    End Sub

    ''' <summary>
    ''' Removes every row that IsSubtotal recognises. The index advances only when nothing was
    ''' removed, because RemoveAt shifts the next row into the current position.
    ''' </summary>
    Private Sub RemoveSubtotalRows()
        Dim index As Integer = 0
        With myAnsatzerfassungData.Data.AnsatzerfassungSelect.Rows
            While index < .Count
                If IsSubtotal(CType(.Item(index), AnsatzerfassungDataSet.AnsatzerfassungSelectRow)) Then
                    .RemoveAt(index)
                Else
                    index += 1
                End If
            End While
        End With
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' An empty value, Nothing included, makes the next Load or Save use the database; any other
    ''' value makes them use that file.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return myFileName
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing OrElse Value.Length = 0 Then
                myFileName = String.Empty
            Else
                myFileName = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A database load uses the criteria given to the constructor, while a Store built from a file
    ''' path takes everything, criteria included, from the file.
    ''' </summary>
    Public Sub Load()
        If myFileName.Length = 0 Then
            LoadFromDatabase()
        Else
            LoadFromFile()
        End If
    End Sub

    ''' <summary>
    ''' Subtotal rows are removed before writing so neither path persists them. Restoring the
    ''' setting afterwards runs AddSubtotalRows again, which recomputes the sums from the saved
    ''' values.
    ''' </summary>
    Public Sub Save()
        Dim previousIncludeSubtotalRows As Boolean = IncludeSubtotalRows
        IncludeSubtotalRows = False
        If myFileName.Length = 0 Then
            SaveToDatabase()
        Else
            SaveToFile()
        End If
        IncludeSubtotalRows = previousIncludeSubtotalRows
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property Rechtstraeger() As Guid
        Get
            Return myAnsatzerfassungData.Rechtstraeger
        End Get
    End Property

    Public ReadOnly Property RechtstraegerBezeichnung() As String
        Get
            Return myAnsatzerfassungData.RechtstraegerBezeichnung
        End Get
    End Property

    Public ReadOnly Property Startjahr() As Integer
        Get
            Return myAnsatzerfassungData.Startjahr
        End Get
    End Property

    Public ReadOnly Property Planvariante01() As Guid
        Get
            Return myAnsatzerfassungData.Planvariante01
        End Get
    End Property

    Public ReadOnly Property Planvariante01Bezeichnung() As String
        Get
            Return myAnsatzerfassungData.Planvariante01Bezeichnung
        End Get
    End Property

    Public ReadOnly Property Planvariante23() As Guid
        Get
            Return myAnsatzerfassungData.Planvariante23
        End Get
    End Property

    Public ReadOnly Property Planvariante23Bezeichnung() As String
        Get
            Return myAnsatzerfassungData.Planvariante23Bezeichnung
        End Get
    End Property

    Public ReadOnly Property ErgebnisAnzeige() As ErgebnisAnzeige
        Get
            Return myAnsatzerfassungData.ErgebnisAnzeige
        End Get
    End Property

    Public ReadOnly Property OutgoingComment() As String
        Get
            Return myAnsatzerfassungData.OutgoingComment
        End Get
    End Property

    ''' <summary>
    ''' The only comment that can be set from outside; Nothing is stored as empty.
    ''' </summary>
    Public Property IncomingComment() As String
        Get
            Return myAnsatzerfassungData.IncomingComment
        End Get
        Set(ByVal Value As String)
            If String.IsNullOrEmpty(Value) Then
                myAnsatzerfassungData.IncomingComment = String.Empty
            Else
                myAnsatzerfassungData.IncomingComment = Value
            End If
        End Set
    End Property

    Public ReadOnly Property MusterSachbuchteil() As String
        Get
            Return myAnsatzerfassungData.MusterSachbuchteil
        End Get
    End Property

    Public ReadOnly Property MusterGliederung() As String
        Get
            Return myAnsatzerfassungData.MusterGliederung
        End Get
    End Property

    Public ReadOnly Property MusterObjekt() As String
        Get
            Return myAnsatzerfassungData.MusterObjekt
        End Get
    End Property

    Public ReadOnly Property MusterGruppierung() As String
        Get
            Return myAnsatzerfassungData.MusterGruppierung
        End Get
    End Property

    Public ReadOnly Property MusterUnterkonto() As String
        Get
            Return myAnsatzerfassungData.MusterUnterkonto
        End Get
    End Property

    Public ReadOnly Property OrganisatorischeEinheit() As Guid
        Get
            Return myAnsatzerfassungData.OrganisatorischeEinheit
        End Get
    End Property

    Public ReadOnly Property OrganisatorischeEinheitEchtNummer() As String
        Get
            Return myAnsatzerfassungData.OrganisatorischeEinheitEchtNummer
        End Get
    End Property

    Public ReadOnly Property MusterKostenstelle() As String
        Get
            Return myAnsatzerfassungData.MusterKostenstelle
        End Get
    End Property

    Public ReadOnly Property MusterKostentraegerGruppe() As String
        Get
            Return myAnsatzerfassungData.MusterKostentraegerGruppe
        End Get
    End Property

    Public ReadOnly Property MusterKostentraeger() As String
        Get
            Return myAnsatzerfassungData.MusterKostentraeger
        End Get
    End Property

    Public ReadOnly Property Bewirtschafter() As Guid
        Get
            Return myAnsatzerfassungData.Bewirtschafter
        End Get
    End Property

    ''' <summary>
    ''' For example, BewirtschafterNummer 7 with full name N gives "BEW 7 - N", and without a name
    ''' "BEW 7". A Nummer of 0 means no Bewirtschafter and gives an empty title.
    ''' </summary>
    Public ReadOnly Property BewirtschafterTitel() As String
        Get
            If myAnsatzerfassungData.BewirtschafterNummer = 0 Then
                Return String.Empty
            Else
                Dim titel As String = "BEW " & myAnsatzerfassungData.BewirtschafterNummer.ToString
                If Not String.IsNullOrEmpty(myAnsatzerfassungData.BewirtschafterFullName) Then
                    titel &= " - " & myAnsatzerfassungData.BewirtschafterFullName
                End If
                Return titel
            End If
        End Get
    End Property

    Public ReadOnly Property AndereHaushaltsstellenSchreibgeschuetztAnzeigen() As Boolean
        Get
            Return myAnsatzerfassungData.AndereHaushaltsstellenSchreibgeschuetztAnzeigen
        End Get
    End Property

    ''' <summary>
    ''' Returns the live dataset, so callers edit the same rows that Save writes; the setter refuses
    ''' Nothing.
    ''' </summary>
    Public Property Data() As AnsatzerfassungDataSet
        Get
            Return myAnsatzerfassungData.Data
        End Get
        Set(ByVal Value As AnsatzerfassungDataSet)
            If Value Is Nothing Then
                Throw New System.ArgumentNullException("value", "Data must not be Nothing.")
            End If
            myAnsatzerfassungData.Data = Value
        End Set
    End Property

    Public ReadOnly Property WasDataLoaded() As Boolean
        Get
            Return myWasDataLoaded
        End Get
    End Property

    Public ReadOnly Property IsOnline() As Boolean
        Get
            Return myFileName.Length = 0
        End Get
    End Property

#End Region

#Region "Public Shared Properties & Methods"

    ''' <summary>
    ''' Group key of the coarse subtotal level: the first 15 characters of HaushaltsstelleNummer. A
    ''' number shorter than 15 characters makes Substring throw.
    ''' </summary>
    Public Shared Function GetSbGldObjGrp(ByVal row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow) As String
        If row Is Nothing Then
            Throw New ArgumentNullException("row")
        End If
        Return row.HaushaltsstelleNummer.Substring(0, 15)
    End Function

    ''' <summary>
    ''' Group key of the Unterkonto level, always 22 characters long. If the 16th character is a
    ''' dot, the first 22 characters are kept: the prefix, the dot and six more. Otherwise ".000000"
    ''' is appended to the 15-character prefix, so a number without an Unterkonto part falls into
    ''' the same group as one whose Unterkonto part is 000000.
    ''' </summary>
    Public Shared Function GetSbGldObjGrpUk(ByVal row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow) As String
        If row Is Nothing Then
            Throw New ArgumentNullException("row")
        End If
        Dim sbGldObjGrpUk As String
        Dim nummer As String = row.HaushaltsstelleNummer
        If nummer.Chars(15) = "."c Then
            sbGldObjGrpUk = nummer.Substring(0, 22)
        Else
            sbGldObjGrpUk = nummer.Substring(0, 15) & ".000000"
        End If
        Return sbGldObjGrpUk
    End Function

    ''' <summary>
    ''' Switching on takes effect only while a SubtotalView is set; without one the assignment is
    ''' ignored and the property stays False. Switching off always takes effect. Assigning the
    ''' current value does nothing and raises no events.
    ''' </summary>
    Public Property IncludeSubtotalRows() As Boolean
        Get
            Return myIncludeSubtotalRows
        End Get
        Set(ByVal value As Boolean)
            If value <> myIncludeSubtotalRows AndAlso (mySubtotalView IsNot Nothing OrElse Not value) Then
                OnIncludeSubtotalRowsChanging()
                If value Then
                    AddSubtotalRows()
                Else
                    RemoveSubtotalRows()
                End If
                myIncludeSubtotalRows = value
                OnIncludeSubtotalRowsChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' A row counts as a subtotal when its HaushaltsstelleBezeichnung is null or empty.
    ''' </summary>
    Public Shared Function IsSubtotal(ByVal row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow) As Boolean
        If row Is Nothing Then
            Throw New ArgumentNullException("row")
        End If
        Return row.IsHaushaltsstelleBezeichnungNull OrElse String.IsNullOrEmpty(row.HaushaltsstelleBezeichnung)
    End Function

    ''' <summary>
    ''' Separates the Unterkonto-level subtotal, which carries the source row's UnterkontoNummer,
    ''' from the coarser level, which CheckSubtotal gives an empty UnterkontoNummer.
    ''' </summary>
    Public Shared Function IsUnterkontoSubtotal(ByVal row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow) As Boolean
        If row Is Nothing Then
            Throw New ArgumentNullException("row")
        End If
        Return IsSubtotal(row) AndAlso row.UnterkontoNummer.Length > 0
    End Function

    ''' <summary>
    ''' Public, so callers can also lock or unlock the past-year columns; AddSubtotalRows unlocks
    ''' them and locks them again at its end.
    ''' </summary>
    Public Sub SetPastAmountColumnsReadOnly(ByVal setReadOnly As Boolean)
        With myAnsatzerfassungData.Data.AnsatzerfassungSelect
            .Columns("Ansatz0").ReadOnly = setReadOnly
            .Columns("Ansatz1").ReadOnly = setReadOnly
            .Columns("Ergebnis0").ReadOnly = setReadOnly
            .Columns("Ergebnis1").ReadOnly = setReadOnly
        End With
    End Sub

    ''' <summary>
    ''' Must be set before IncludeSubtotalRows can be switched on. Replacing the view while
    ''' subtotals are shown does not recompute them.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")> _
    Public Property SubtotalView() As DataView
        Get
            Return mySubtotalView
        End Get
        Set(ByVal value As DataView)
            mySubtotalView = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing or DBNull maps to Ist; any other value is converted with CType.
    ''' </summary>
    Public Shared Function ToErgebnisAnzeige(ByVal value As Object) As ErgebnisAnzeige
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return ErgebnisAnzeige.Ist
        Else
            Return CType(value, ErgebnisAnzeige)
        End If
    End Function

    ''' <summary>
    ''' Nothing or DBNull maps to Unrestricted; any other value is converted with CType.
    ''' </summary>
    Public Shared Function ToAnsatzEntryPolicy(ByVal value As Object) As AnsatzEntryPolicy
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return AnsatzEntryPolicy.Unrestricted
        Else
            Return CType(value, AnsatzEntryPolicy)
        End If
    End Function

    ''' <summary>
    ''' Nothing or DBNull maps to ByAnsatzAndErgebnis; any other value is converted with CType.
    ''' </summary>
    Public Shared Function ToAnsatzEntryFiltering(ByVal value As Object) As AnsatzEntryFiltering
        If value Is Nothing OrElse Convert.IsDBNull(value) Then
            Return AnsatzEntryFiltering.ByAnsatzAndErgebnis
        Else
            Return CType(value, AnsatzEntryFiltering)
        End If
    End Function

#End Region

#Region "IDisposable Support"

#If Not TRAP_DISPOSE Then

    ''' <summary>
    ''' Set by the first Dispose call, so later calls skip the cleanup.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If myAnsatzerfassungData IsNot Nothing Then
                    myAnsatzerfassungData.Dispose()
                    myAnsatzerfassungData = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Disposes the owned data, and SuppressFinalize keeps the object out of finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End If

#End Region

End Class

#End Region
