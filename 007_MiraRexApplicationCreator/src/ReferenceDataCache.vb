Imports System
Imports System.Collections.Generic
Imports System.Data

''' <summary>
''' Ein Cache zur Zwischenspeicherung von Referenzdaten aus der Datenbank.
''' </summary>
Public NotInheritable Class ReferenceDataCache

    ''' <summary>
    ''' The two maps are kept apart because a retriever fixes IgnoreArbitraryRestrictions on its
    ''' accessor when it is created. A table can therefore be cached twice, once per flag value.
    ''' Each map is also the lock object that guards it.
    ''' </summary>
    Private Shared myRetrieversRespectingArbitraryRestrictions As New Dictionary(Of Table, RetrieverBase)
    Private Shared myRetrieversIgnoringArbitraryRestrictions As New Dictionary(Of Table, RetrieverBase)


    ''' <summary>
    ''' The class has only shared members, so instances are never created.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Gibt die Referenzdaten zur angegebenen Referenztabelle, geordnet nach Anzeigetext, zurück.
    ''' </summary>
    ''' <param name="table">Die Tabelle, zu der die Referenzdaten zurückgegeben werden sollen.</param>
    Public Overloads Shared Function GetReferenceData(ByVal table As Table) As DataTable
        Return GetReferenceData(CType(Nothing, IDbTransaction), table, False)
    End Function

    ''' <summary>
    ''' Gibt die Referenzdaten zur angegebenen Referenztabelle, geordnet nach Anzeigetext, zurück.
    ''' </summary>
    ''' <param name="table">Die Tabelle, zu der die Referenzdaten zurückgegeben werden sollen.</param>
    ''' <param name="ignoreArbitraryRestrictions">Gibt an, ob Einschränkungen, die durch die
    ''' Einbindung der Basisdaten in Applikationen bekannt sind, ignoriert werden sollen.</param>
    Public Overloads Shared Function GetReferenceData(ByVal table As Table, ByVal ignoreArbitraryRestrictions As Boolean) As DataTable
        Return GetReferenceData(CType(Nothing, IDbTransaction), table, ignoreArbitraryRestrictions)
    End Function

    ''' <summary>
    ''' Gibt die Referenzdaten zur angegebenen Referenztabelle, geordnet nach Anzeigetext, zurück.
    ''' </summary>
    ''' <param name="transaction">Die Transaktion, innerhalb derer die Daten geladen werden sollen.</param>
    ''' <param name="table">Die Tabelle, zu der die Referenzdaten zurückgegeben werden sollen.</param>
    Public Overloads Shared Function GetReferenceData(ByVal transaction As IDbTransaction, ByVal table As Table) As DataTable
        Return GetReferenceData(transaction, table, False)
    End Function

    ''' <summary>
    ''' Gibt die Referenzdaten zur angegebenen Referenztabelle, geordnet nach Anzeigetext, zurück.
    ''' </summary>
    ''' <param name="transaction">Die Transaktion, innerhalb derer die Daten geladen werden sollen.</param>
    ''' <param name="table">Die Tabelle, zu der die Referenzdaten zurückgegeben werden sollen.</param>
    ''' <param name="ignoreArbitraryRestrictions">Gibt an, ob Einschränkungen, die durch die
    ''' Einbindung der Basisdaten in Applikationen bekannt sind, ignoriert werden sollen.</param>
    Public Overloads Shared Function GetReferenceData(ByVal transaction As IDbTransaction, ByVal table As Table, ByVal ignoreArbitraryRestrictions As Boolean) As DataTable
        If table Is Nothing Then Throw New ArgumentNullException("table")
        ' Only SmallTableRetriever offers GetTable. Rejecting ManyRowsExpected tables here
        ' ensures the map never holds a BigTableRetriever for such a table, which is why the
        ' DirectCast below succeeds.
        If table.ManyRowsExpected Then Throw New ArgumentException("Diese Überladung von GetReferenceData ist nur für Tabellen mit ManyRowsExpected = False verwendbar.", "table")

        Dim retriever As SmallTableRetriever
        If ignoreArbitraryRestrictions Then
            ' The lock covers only lookup and insertion. Loading happens after it is released,
            ' under the retriever's own lock.
            SyncLock myRetrieversIgnoringArbitraryRestrictions
                If myRetrieversIgnoringArbitraryRestrictions.ContainsKey(table) Then
                    retriever = DirectCast(myRetrieversIgnoringArbitraryRestrictions.Item(table), SmallTableRetriever)
                Else
                    retriever = New SmallTableRetriever(table, True)
                    myRetrieversIgnoringArbitraryRestrictions.Add(table, retriever)
                End If
            End SyncLock
            ' The transaction is used only by the call that first loads the table. Later calls
            ' get the cached table whatever transaction they pass.
            Return retriever.GetTable(transaction)
        Else
            SyncLock myRetrieversRespectingArbitraryRestrictions
                If myRetrieversRespectingArbitraryRestrictions.ContainsKey(table) Then
                    retriever = DirectCast(myRetrieversRespectingArbitraryRestrictions.Item(table), SmallTableRetriever)
                Else
                    retriever = New SmallTableRetriever(table, False)
                    myRetrieversRespectingArbitraryRestrictions.Add(table, retriever)
                End If
            End SyncLock
            Return retriever.GetTable(transaction)
        End If
    End Function

    ''' <summary>
    ''' Liest eine Datenzeile mit der angegebenen Primary Key-ID aus der
    ''' entsprechenden Tabelle aus und gibt sie zurück. Die Datenzeile wird ausschliesslich
    ''' zum Lesen verwendet, ohne LockManagement und ohne Speicherung von Änderungen.
    ''' Falls sie später nochmals angefordert wird, wird sie aus dem Cache zurückgegeben.
    ''' </summary>
    ''' <param name="table">Die Tabelle, aus der die Daten übernommen werden sollen.</param>
    ''' <param name="primaryKey">Der Primärschlüssel der zu findenden Zeile.</param>
    Public Overloads Shared Function GetReferenceData(ByVal table As Table, ByVal primaryKey As Guid) As DataRow
        Return GetReferenceData(CType(Nothing, IDbTransaction), table, primaryKey, False)
    End Function

    ''' <summary>
    ''' Liest eine Datenzeile mit der angegebenen Primary Key-ID aus der
    ''' entsprechenden Tabelle aus und gibt sie zurück. Die Datenzeile wird ausschliesslich
    ''' zum Lesen verwendet, ohne LockManagement und ohne Speicherung von Änderungen.
    ''' Falls sie später nochmals angefordert wird, wird sie aus dem Cache zurückgegeben.
    ''' </summary>
    ''' <param name="table">Die Tabelle, aus der die Daten übernommen werden sollen.</param>
    ''' <param name="primaryKey">Der Primärschlüssel der zu findenden Zeile.</param>
    ''' <param name="ignoreArbitraryRestrictions">Gibt an, ob Einschränkungen, die durch die
    ''' Einbindung der Basisdaten in Applikationen bekannt sind, ignoriert werden sollen.</param>
    Public Overloads Shared Function GetReferenceData(ByVal table As Table, ByVal primaryKey As Guid, ByVal ignoreArbitraryRestrictions As Boolean) As DataRow
        Return GetReferenceData(CType(Nothing, IDbTransaction), table, primaryKey, ignoreArbitraryRestrictions)
    End Function

    ''' <summary>
    ''' Liest eine Datenzeile mit der angegebenen Primary Key-ID aus der
    ''' entsprechenden Tabelle aus und gibt sie zurück. Die Datenzeile wird ausschliesslich
    ''' zum Lesen verwendet, ohne LockManagement und ohne Speicherung von Änderungen.
    ''' Falls sie später nochmals angefordert wird, wird sie aus dem Cache zurückgegeben.
    ''' </summary>
    ''' <param name="transaction">Die Transaktion, innerhalb derer die Daten geladen werden sollen.</param>
    ''' <param name="table">Die Tabelle, aus der die Daten übernommen werden sollen.</param>
    ''' <param name="primaryKey">Der Primärschlüssel der zu findenden Zeile.</param>
    Public Overloads Shared Function GetReferenceData(ByVal transaction As IDbTransaction, ByVal table As Table, ByVal primaryKey As Guid) As DataRow
        Return GetReferenceData(transaction, table, primaryKey, False)
    End Function

    ''' <summary>
    ''' Liest eine Datenzeile mit der angegebenen Primary Key-ID aus der
    ''' entsprechenden Tabelle aus und gibt sie zurück. Die Datenzeile wird ausschliesslich
    ''' zum Lesen verwendet, ohne LockManagement und ohne Speicherung von Änderungen.
    ''' Falls sie später nochmals angefordert wird, wird sie aus dem Cache zurückgegeben.
    ''' </summary>
    ''' <param name="transaction">Die Transaktion, innerhalb derer die Daten geladen werden sollen.</param>
    ''' <param name="table">Die Tabelle, aus der die Daten übernommen werden sollen.</param>
    ''' <param name="primaryKey">Der Primärschlüssel der zu findenden Zeile.</param>
    ''' <param name="ignoreArbitraryRestrictions">Gibt an, ob Einschränkungen, die durch die
    ''' Einbindung der Basisdaten in Applikationen bekannt sind, ignoriert werden sollen.</param>
    Public Overloads Shared Function GetReferenceData(ByVal transaction As IDbTransaction, ByVal table As Table, ByVal primaryKey As Guid, ByVal ignoreArbitraryRestrictions As Boolean) As DataRow
        ' There is no empty-key check at this level. BigTableRetriever returns Nothing for
        ' Guid.Empty, while SmallTableRetriever looks the key up in its loaded rows.
        If table Is Nothing Then Throw New ArgumentNullException("table")

        Dim retriever As RetrieverBase
        If ignoreArbitraryRestrictions Then
            SyncLock myRetrieversIgnoringArbitraryRestrictions
                If myRetrieversIgnoringArbitraryRestrictions.ContainsKey(table) Then
                    retriever = myRetrieversIgnoringArbitraryRestrictions.Item(table)
                Else
                    ' ManyRowsExpected is read only when the retriever is created. Small
                    ' tables are loaded whole on first use; big tables are loaded row by row.
                    If table.ManyRowsExpected Then
                        retriever = New BigTableRetriever(table, True)
                    Else
                        retriever = New SmallTableRetriever(table, True)
                    End If
                    myRetrieversIgnoringArbitraryRestrictions.Add(table, retriever)
                End If
            End SyncLock
            Return retriever.GetRow(transaction, primaryKey)
        Else
            SyncLock myRetrieversRespectingArbitraryRestrictions
                If myRetrieversRespectingArbitraryRestrictions.ContainsKey(table) Then
                    retriever = myRetrieversRespectingArbitraryRestrictions.Item(table)
                Else
                    If table.ManyRowsExpected Then
                        retriever = New BigTableRetriever(table, False)
                    Else
                        retriever = New SmallTableRetriever(table, False)
                    End If
                    myRetrieversRespectingArbitraryRestrictions.Add(table, retriever)
                End If
            End SyncLock
            Return retriever.GetRow(transaction, primaryKey)
        End If
    End Function

    ''' <summary>
    ''' Stellt sicher, dass Änderungen an der Tabelle und den direkt oder indirekt
    ''' von ihr abhängigen Sichten in der jeweils nächsten Anfrage durch den Cache
    ''' frisch geladen werden und nicht angezeigt wird.
    ''' </summary>
    ''' <param name="table">Die Tabelle, deren Cache-Status aufgehoben werden soll.
    ''' </param>
    Public Shared Sub Flush(ByVal table As Table)
        ' Removing a key that is absent does nothing. A Nothing table makes Dictionary.Remove
        ' throw ArgumentNullException.
        SyncLock myRetrieversIgnoringArbitraryRestrictions
            myRetrieversIgnoringArbitraryRestrictions.Remove(table)
        End SyncLock
        SyncLock myRetrieversRespectingArbitraryRestrictions
            myRetrieversRespectingArbitraryRestrictions.Remove(table)
        End SyncLock

        ' Tables whose ReferenceView reads the flushed table hold its data too, so they are
        ' dropped as well. Example: if B's reference view contains a ViewTable for A, Flush(A)
        ' removes A and B from both maps. Locks are taken per removal, not for the whole loop.
        For Each t As Table In DefaultObjects.ApplicationDescription.Database.Tables
            If t.ReferenceView IsNot Nothing Then
                For Each v As ViewPart In t.ReferenceView.ViewParts
                    For Each vt As ViewTable In v.ViewTables
                        ' This compares references, so only the same Table instance matches.
                        If vt.Table Is table Then
                            SyncLock myRetrieversIgnoringArbitraryRestrictions
                                myRetrieversIgnoringArbitraryRestrictions.Remove(t)
                            End SyncLock
                            SyncLock myRetrieversRespectingArbitraryRestrictions
                                myRetrieversRespectingArbitraryRestrictions.Remove(t)
                            End SyncLock
                        End If
                    Next
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Leert den kompletten Cache.
    ''' </summary>
    Public Shared Sub Flush()
        ' Retrievers already handed to a running call keep their data. Only new calls get
        ' fresh retrievers.
        SyncLock myRetrieversIgnoringArbitraryRestrictions
            myRetrieversIgnoringArbitraryRestrictions.Clear()
        End SyncLock
        SyncLock myRetrieversRespectingArbitraryRestrictions
            myRetrieversRespectingArbitraryRestrictions.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Holds the table and the restriction flag. The accessor is created lazily on first use.
    ''' </summary>
    Private MustInherit Class RetrieverBase

        Private myTable As Table
        Private myAccessor As DataAccessor
        Private myIgnoreArbitraryRestrictions As Boolean

        Public MustOverride Function GetRow(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid) As DataRow

        Public Sub New(ByVal table As Table, ByVal ignoreArbitraryRestrictions As Boolean)
            MyBase.New()
            If table Is Nothing Then Throw New ArgumentNullException("table")
            myTable = table
            myIgnoreArbitraryRestrictions = ignoreArbitraryRestrictions
        End Sub

        ''' <summary>
        ''' The accessor always uses DefaultObjects.DBFactory and the table's ReferenceView.
        ''' </summary>
        Protected Sub EnsureAccessor()
            If myAccessor Is Nothing Then
                myAccessor = New DataAccessor(DefaultObjects.DBFactory, myTable.ReferenceView)
                myAccessor.IgnoreArbitraryRestrictions = myIgnoreArbitraryRestrictions
            End If
        End Sub

        Protected ReadOnly Property Accessor() As DataAccessor
            Get
                Return myAccessor
            End Get
        End Property
    End Class

    Private Class SmallTableRetriever
        Inherits RetrieverBase

        Public Sub New(ByVal table As Table, ByVal ignoreArbitraryRestrictions As Boolean)
            MyBase.New(table, ignoreArbitraryRestrictions)
            If table.ManyRowsExpected Then Throw New ArgumentException("BigTableRetriever is nur für Tabellen mit ManyRowsExpected = False geeignet.")
        End Sub

        Private myLoaded As Boolean

        Private Sub LoadData(ByVal transaction As IDbTransaction)
            ' Locking on the retriever lets concurrent first callers trigger only one load. A
            ' waiting caller then finds the data already loaded and skips loading.
            SyncLock Me
                EnsureAccessor()
                If Not myLoaded Then
                    Accessor.LoadData(transaction)
                    myLoaded = True
                End If
            End SyncLock
        End Sub

        Public Overrides Function GetRow(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid) As DataRow
            LoadData(transaction)
            ' Rows.Find needs a primary key on the loaded DataTable. It returns Nothing for a
            ' key that no row has.
            Return Accessor.Data.Tables(0).Rows.Find(primaryKey)
        End Function

        Public Function GetTable(ByVal transaction As IDbTransaction) As DataTable
            LoadData(transaction)
            Return Accessor.Data.Tables(0)
        End Function
    End Class

    Private Class BigTableRetriever
        Inherits RetrieverBase

        ''' <summary>
        ''' Only rows that were actually found are kept. A key that loads no row is queried
        ''' again on every call.
        ''' </summary>
        Private cachedRows As New Dictionary(Of Guid, DataRow)

        Public Sub New(ByVal table As Table, ByVal ignoreArbitraryRestrictions As Boolean)
            MyBase.New(table, ignoreArbitraryRestrictions)
            If table.ManyRowsExpected = False Then Throw New ArgumentException("BigTableRetriever is nur für Tabellen mit ManyRowsExpected = True geeignet.")
        End Sub

        Public Overrides Function GetRow(ByVal transaction As IDbTransaction, ByVal primaryKey As Guid) As DataRow
            ' The whole lookup runs under the lock, so concurrent callers do not load the same
            ' key twice.
            SyncLock Me
                EnsureAccessor()

                If primaryKey.Equals(Guid.Empty) Then Return Nothing

                If cachedRows.ContainsKey(primaryKey) Then Return cachedRows.Item(primaryKey)

                ' Only a result count of exactly 1 is accepted. The row is then read as the
                ' last row of Tables(0), which relies on each load adding its row after those
                ' kept from earlier loads.
                If Accessor.LoadData(transaction, True, primaryKey) = 1 Then
                    Dim h As DataRowCollection = Accessor.Data.Tables(0).Rows
                    Dim row As DataRow = h(h.Count - 1)
                    cachedRows.Add(primaryKey, row)
                    Return row
                Else
                    Return Nothing
                End If
            End SyncLock
        End Function
    End Class
End Class
