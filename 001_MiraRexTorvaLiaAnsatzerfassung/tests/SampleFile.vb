Imports System.IO
Imports System.Xml.Serialization
Imports MiraRex.Compression

''' <summary>
''' Builds the sample planning file 003_MiraRexTorvaLiaOfflineClient/sample/Beispiel.SFBPO. A planning
''' run's header (Version, Bezeichnungen) is set only by a database load, so the run is first written
''' as a file the way Store.SaveToFile writes one, then loaded by a Store and saved by it.
''' </summary>
Friend Module SampleFile

    Public ReadOnly Property SamplePath As String
        Get
            Return Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..",
                "003_MiraRexTorvaLiaOfflineClient", "sample", "Beispiel.SFBPO"))
        End Get
    End Property

    ''' <summary>Writes a planning run file as Store.SaveToFile does (LZW-compressed XML).</summary>
    Public Sub WriteRun(ByVal data As AnsatzerfassungData, ByVal fileName As String)
        ' The Usings are disposed innermost first, so the StreamWriter flushes into the
        ' compressing stream and that stream is closed before the file stream. Any compressed data
        ' the compressing stream still holds is therefore written before the file is closed.
        Using fs As New FileStream(fileName, FileMode.Create), df As New LzwCompressingStream(fs), sw As New StreamWriter(df)
            ' Visual Basic needs Call to invoke a method directly on a New expression; the whole
            ' AnsatzerfassungData, with its data set, is serialized in one go.
            Call New XmlSerializer(GetType(AnsatzerfassungData)).Serialize(sw, data)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the run in memory: a header plus twelve Haushaltsstellen rows. The version is a
    ''' parameter, and Build passes AnsatzerfassungData.NeededVersion.
    ''' </summary>
    Public Function CreateRun(ByVal version As Integer) As AnsatzerfassungData
        Dim data As New AnsatzerfassungData With {
            .Version = version,
            .Rechtstraeger = New Guid("6f1c2a40-0000-4000-8000-000000000001"), .RechtstraegerBezeichnung = "Gemeinde Beispielstadt",
            .Startjahr = 2025,
            .Planvariante01 = New Guid("6f1c2a40-0000-4000-8000-000000000002"), .Planvariante01Bezeichnung = "Haushalt 2025/2026",
            .Planvariante23 = New Guid("6f1c2a40-0000-4000-8000-000000000003"), .Planvariante23Bezeichnung = "Entwurf 2027/2028",
            .AnsatzPolicy = AnsatzEntryPolicy.Unrestricted, .ErgebnisAnzeige = ErgebnisAnzeige.Ist,
            .MusterSachbuchteil = "0?", .MusterGliederung = "????", .MusterObjekt = "??", .MusterGruppierung = "????", .MusterUnterkonto = "??????",
            .MusterKostenstelle = "??", .MusterKostentraegerGruppe = "??", .MusterKostentraeger = "??",
            .OutgoingComment = "Bitte die Ansätze 2027 und 2028 bis zum 15. März eintragen. Die Schulgebäude sind mit der Kämmerei abgestimmt."}
        ' The rows are added to the data set held by data itself, so returning data returns them.
        Dim table As AnsatzerfassungDataSet.AnsatzerfassungSelectDataTable = data.Data.AnsatzerfassungSelect
        ' Nummer, Bezeichnung, Vorzeichen (>0 Einnahme), BEW, V. OE, Kostenstelle, Kostenträger,
        ' Ansatz/Ergebnis 2025, Ansatz/Ergebnis 2026, Ansatz 2027, 2028, Erläuterungen 2025-2028, read-only
        Dim rows As Object()() = {
            New Object() {"01.0200.00.1100.000000", "Verwaltungsgebühren", 1, 10, "1.2", "11", "0101", 12000D, 12480D, 13000D, 13390D, 13500D, 14000D, Nothing, "Gebührensatzung ab 1.1.2026", Nothing, Nothing, False},
            New Object() {"01.0200.00.4100.000000", "Dienstbezüge Beamte", -1, 10, "1.2", "11", "0101", 250000D, 248730D, 262000D, 259880D, 271000D, Nothing, Nothing, Nothing, Nothing, Nothing, False},
            New Object() {"01.0200.00.4100.000001", "Dienstbezüge Beamte, Zulagen", -1, 10, "1.2", "11", "0102", 8000D, 7640D, 8200D, 8050D, 8300D, 8400D, Nothing, Nothing, Nothing, Nothing, False},
            New Object() {"01.0200.00.5200.000000", "Geräte und Ausstattung", -1, 20, "1.2.1", "12", "0101", 15000D, 16210D, 15000D, 14870D, Nothing, Nothing, "Ersatz Kopierer", Nothing, Nothing, Nothing, False},
            New Object() {"01.2110.00.1710.000000", "Landeszuweisungen Grundschulen", 1, 20, "3.1", "21", "0201", 95000D, 97500D, 96000D, 98200D, 90000D, 92000D, Nothing, Nothing, Nothing, Nothing, False},
            New Object() {"01.2110.00.5000.000000", "Unterhaltung der Schulgebäude", -1, 20, "3.1", "21", "0201", 120000D, 131400D, 125000D, 118900D, 130000D, 135000D, "Dachsanierung Turnhalle", "Fenster Altbau", "Malerarbeiten Flure", Nothing, False},
            New Object() {"01.2110.00.5400.000000", "Bewirtschaftung Schulgebäude", -1, 30, "3.1", "21", "0202", 64000D, 66120D, 66000D, 69340D, 70000D, 72000D, Nothing, Nothing, Nothing, Nothing, False},
            New Object() {"01.4640.00.1620.000000", "Elternbeiträge Kindertagesstätten", 1, 30, "3.12", "22", "0301", 180000D, 176400D, 185000D, 183100D, 188000D, 190000D, Nothing, "neue Beitragsstaffel", Nothing, Nothing, False},
            New Object() {"01.4640.00.7170.000000", "Zuschüsse an freie Träger", -1, Nothing, "3.12", "22", "0301", 410000D, 410000D, 425000D, 425000D, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False},
            New Object() {"01.6300.00.1100.000000", "Sondernutzungsgebühren", 1, 40, "6.3", "31", "0401", Nothing, 0D, Nothing, 0D, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False},
            New Object() {"01.6300.00.5100.000000", "Unterhaltung Gemeindestraßen", -1, 40, "6.3", "31", "0401", 210000D, 198760D, 215000D, 221340D, 220000D, 225000D, Nothing, "Winterdienst eingerechnet", Nothing, Nothing, True},
            New Object() {"02.6300.00.9500.000000", "Baumaßnahme Ortsdurchfahrt", -1, 40, "6.3", "31", "0402", 500000D, 312000D, 350000D, 402500D, 150000D, 0D, "1. Bauabschnitt", "2. Bauabschnitt", Nothing, Nothing, False}}
        ' index starts at 0 and is incremented before use, so the rows get IDs 1 to 12 in array
        ' order.
        Dim index As Integer
        For Each values As Object() In rows
            index += 1
            Dim row As AnsatzerfassungDataSet.AnsatzerfassungSelectRow = table.NewAnsatzerfassungSelectRow()
            ' The last GUID group is the index padded to twelve digits. For example, the third row
            ' gets 6f1c2a40-0000-4000-9000-000000000003. The IDs are the same on every build,
            ' which the byte comparison in StoreTests relies on.
            row.HaushaltsstelleID = New Guid(String.Format("6f1c2a40-0000-4000-9000-{0:000000000000}", index))
            row.HaushaltsstelleNummer = CStr(values(0))
            ' Characters from position 16 on are the last dot-separated group, for example
            ' "000000" from "01.0200.00.1100.000000".
            row.UnterkontoNummer = CStr(values(0)).Substring(16)
            row.HaushaltsstelleBezeichnung = CStr(values(1))
            row.Vorzeichen = CShort(values(2))
            ' A Nothing here, as for "Zuschüsse an freie Träger", leaves BewirtschafterNummer null
            ' instead of setting 0.
            If values(3) IsNot Nothing Then row.BewirtschafterNummer = CInt(values(3))
            row.VerursachendeOENummer = CStr(values(4))
            row.KostenstelleNummer = CStr(values(5))
            ' The four-character value is split into two parts: "0402" gives the group "04" and
            ' the Kostenträger "02".
            row.KostentraegergruppeNummer = CStr(values(6)).Substring(0, 2)
            row.KostentraegerNummer = CStr(values(6)).Substring(2)
            ' These ten columns take values(7) to values(16) in order: the six amounts, then the
            ' four Erläuterungen.
            Dim columns() As String = {"Ansatz0", "Ergebnis0", "Ansatz1", "Ergebnis1", "Ansatz2", "Ansatz3", "Erlaeuterung0", "Erlaeuterung1", "Erlaeuterung2", "Erlaeuterung3"}
            For column As Integer = 0 To columns.Length - 1
                ' A Nothing leaves the column null, which is kept apart from zero.
                ' "Sondernutzungsgebühren" has a null Ansatz0 but an Ergebnis0 of 0.
                If values(column + 7) IsNot Nothing Then row(columns(column)) = values(column + 7)
            Next
            ' The marker is set when any of Erlaeuterung0 to Erlaeuterung3 is non-null.
            ' "Verwaltungsgebühren" gets it from Erlaeuterung1, while "Dienstbezüge Beamte" stays
            ' unmarked.
            If Enumerable.Range(0, 4).Any(Function(year) Not row.IsNull("Erlaeuterung" & year)) Then row.HatErlaeuterungen = "●"
            ' Only "Unterhaltung Gemeindestraßen" has True in values(17).
            row.IsReadOnly = CBool(values(17))
            table.AddAnsatzerfassungSelectRow(row)
        Next
        ' Marks every added row as unchanged rather than as added before the run is written.
        data.Data.AcceptChanges()
        Return data
    End Function

    ''' <summary>Writes the sample run to fileName through Store.Save.</summary>
    Public Sub Build(ByVal fileName As String)
        ' The file WriteRun writes is only an intermediate. The Store loads it and saves it back
        ' over the same name, so the file left behind is the one Store.Save produced. Load must
        ' come before Save.
        WriteRun(CreateRun(AnsatzerfassungData.NeededVersion), fileName)
        Using store As New Store(fileName)
            store.Load()
            store.Save()
        End Using
    End Sub

End Module
