Option Strict On
Option Explicit On
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.ApplicationCreator

''' <summary>Verwaltet einen Migrationsvorgang, bei dem fremde Datenbestände in die
''' Datenbank der erzeugten Anwendung übertragen werden.</summary>
Public Class DataMigrator

	Private mySourceConnection As IDbConnection
	Private myApplicationDescription As ApplicationDescription
	Private myDBFactory As IDBFactory
	Private isImportTableValid As Boolean
	Private isMigrationAborted As Boolean
	Private myTransaction As IDbTransaction
	Private myCommandTimeoutSeconds As Integer
	Private myRowsPerSave As Integer = 1000
	Private mySavesPerTransaction As Integer = 0
	Private destinationConnection As IDbConnection
	Private mySkipEmptyReferences As Boolean
	Private myStringHandling As StringHandlingOption = StringHandlingOption.Copy
	Private myRowValidatorsEnabled As Boolean = True

	Public Event ImportData As EventHandler(Of ImportDataEventArgs)
	''' <summary>Signalisiert den Beginn des Imports einer Tabelle.</summary>
	Public Event BeginTableImport As EventHandler(Of BeginTableImportEventArgs)
	''' <summary>Signalisiert den Abschluss eines Imports einer Tabelle.</summary>
	Public Event EndImportTable As EventHandler(Of EndImportTableEventArgs)
	''' <summary>Erlaubt dem Empfänger des Events den Ablauf der Migration und zeigt den aktuellen Status an.</summary>
	Public Event DisplayStatus As EventHandler(Of DisplayStatusEventArgs)

#Region " Event-Raising Methods "

	Protected Sub OnImportData(ByVal e As ImportDataEventArgs)
		RaiseEvent ImportData(Me, e)
	End Sub
	Protected Sub OnBeginTableImport(ByVal e As BeginTableImportEventArgs)
		RaiseEvent BeginTableImport(Me, e)
	End Sub
	Protected Sub OnEndImportTable(ByVal e As EndImportTableEventArgs)
		RaiseEvent EndImportTable(Me, e)
	End Sub
	Protected Function OnDisplayStatus(ByVal destinationTableName As String, ByVal rowCount As Integer, ByVal skippedRows As Integer) As Boolean
		Dim e As New DisplayStatusEventArgs(destinationTableName, rowCount, skippedRows)
		RaiseEvent DisplayStatus(Me, e)
		' The abort flag latches and is reset only at the start of Migrate. Every later
		' ImportTable call then returns at once.
		If e.Abort Then
			isMigrationAborted = True
		End If
		Return Not e.Abort
	End Function

#End Region

	''' <summary>
	''' Hashtabelle zum Speichern des PrimaryKey-Mappings
	''' </summary>
	Private primaryKeyHashTableByTable As New Dictionary(Of Table, Dictionary(Of Object, Guid))

	Public Sub New(ByVal sourceConnection As IDbConnection, ByVal applicationDescription As ApplicationDescription, ByVal dbFactory As IDBFactory)
		If sourceConnection Is Nothing Then Throw New ArgumentNullException("sourceConnection")
		If applicationDescription Is Nothing Then Throw New ArgumentNullException("applicationDescription")
		If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
		mySourceConnection = sourceConnection
		myApplicationDescription = applicationDescription
		myDBFactory = dbFactory
	End Sub

	''' <summary>
	''' Holt aus dem Hash-Table eine bereits übersetzten Prümary-Key
	''' </summary>
	''' <param name="Table">Die Tabelle von welcher ein Primary-Key geholt werden soll</param>
	''' <param name="sourceKey">Der OLD/Source Keyname</param>
	Private Function GetCachedPrimaryKey(ByVal table As Table, ByVal sourceKey As Object) As Object

		If primaryKeyHashTableByTable.ContainsKey(table) Then
			Dim pkHashTable As Dictionary(Of Object, Guid) = primaryKeyHashTableByTable.Item(table)

			' This upper-casing must match the one in StorePrimaryKey. If
			' UsePrimaryKeySourceStringsInUpperCase changes between storing and looking up,
			' string keys no longer match.
			If UsePrimaryKeySourceStringsInUpperCase Then
				Dim aString As String = TryCast(sourceKey, String)
				If aString IsNot Nothing Then
					sourceKey = aString.ToUpper()
				End If
			End If

			' The lookup uses Object.Equals on the boxed key. A boxed Integer 5 and a boxed
			' Long 5 are different keys, so the source column types must match those used in
			' StorePrimaryKey.
			If pkHashTable.ContainsKey(sourceKey) Then
				Return pkHashTable.Item(sourceKey)

			Else
				' Wenn für einen bestimmten Key noch keine Daten vorliegen, IsNull zurückliefern
				Return DBNull.Value
			End If
		Else
			' A table whose keys were never stored is an error. A table that is known but
			' lacks this key returns DBNull. Master tables must therefore be imported with
			' rememberPrimaryKeys before any table that references them.
			Throw New MigrationException("Für " & table.Name & " existieren noch keine gecachten Primärschlüssel.")
		End If
	End Function


	''' <summary>
	''' Transaktion comitten und eine neue starten
	''' </summary>
	Private Sub CommitAndReopenTransaction()
		' The new transaction runs on a new connection from the factory. Any caller still
		' holding the old Transaction reference holds a committed one.
		myTransaction.Commit()
		destinationConnection.Close()

		' New Transaction ....
		destinationConnection = myDBFactory.CreateConnection()
		destinationConnection.Open()
		myTransaction = destinationConnection.BeginTransaction()
	End Sub

	''' <summary>Definiert einen Timeout für das Schreiben des Datensatzes.</summary>
	''' <remarks>Defaultmässig ist kein Timeout aktiv.</remarks>
	Public Property CommandTimeoutSeconds() As Integer
		Get
			Return myCommandTimeoutSeconds
		End Get
		Set(ByVal value As Integer)
			' 0, the default, means no timeout is set on the commands.
			If value < 0 Then
				Throw New ArgumentOutOfRangeException("CommandTimeoutSeconds", _
					"CommandTimeoutSeconds kann nicht negativ sein.")
			End If
			myCommandTimeoutSeconds = value
		End Set
	End Property

	''' <summary>Legt fest, wieviele Datensätze auf einmal in die neue Datenbank gespeichert werden.</summary>
	''' <remarks>Defaultmässig werden immer 1000 Datensätze auf einmal gespeichert. Dieser Wert muss mindestens
	''' 1 sein. Die Performance kann sich erhöhen, wenn der Wert vergrössert wird. Das Speicher-Timeout kann
	''' nämlich pro Transaktion nur einmal abgefragt werden.</remarks>
	Public Property RowsPerSave() As Integer
		Get
			Return myRowsPerSave
		End Get
		Set(ByVal value As Integer)
			If value < 1 Then
				Throw New ArgumentOutOfRangeException("RowsPerSave", "RowsPerSave muss mindestens 1 sein.")
			End If
			myRowsPerSave = value
		End Set
	End Property

	''' <summary>Legt fest, nach wievielen Saves eine Transaktion committed und wieder eröffnet wird.</summary>
	''' <remarks>Starten Sie anstelle von mehreren Saves pro Transaktion lieber mehrere Migrationen,
	''' dadurch wird bei einem Abbruch weniger Speicher verwendet.</remarks>
	Public Property SavesPerTransaction() As Integer
		Get
			Return mySavesPerTransaction
		End Get
		Set(ByVal value As Integer)
			If value < 0 Then
				Throw New ArgumentOutOfRangeException("SavesPerTransaction", _
					"SavesPerTransaction kann nicht negativ sein.")
			End If
			mySavesPerTransaction = value
		End Set
	End Property

	''' <summary>Führt den Migrationsvorgang durch.</summary>
	Public Sub Migrate()
		isMigrationAborted = False
		' The source is opened only if it was closed and closed only if it was opened here, so
		' a caller's open connection stays open.
		Dim isSourceOpen As Boolean = (mySourceConnection.State = ConnectionState.Open)
		Const ERRAPPENDTEXT As String = _
			"Bei der Migration ist ein Fehler aufgetreten." & _
			ControlChars.CrLf & ControlChars.CrLf & _
			"Ergänzende Informationen: "
		Try
			Try
				If Not isSourceOpen Then mySourceConnection.Open()
				destinationConnection = myDBFactory.CreateConnection()
				Try
					destinationConnection.Open()
					myTransaction = destinationConnection.BeginTransaction()
					Try
						isImportTableValid = True
						Dim e As New ImportDataEventArgs(mySourceConnection)
						OnImportData(e)
						' The handler must set IsMigrationFinished to get a commit. Otherwise,
						' after an abort, or on any exception, the open transaction is rolled
						' back.
						If e.IsMigrationFinished AndAlso Not isMigrationAborted Then
							myTransaction.Commit()
						Else
							myTransaction.Rollback()
						End If
					Catch
						myTransaction.Rollback()
						Throw
					Finally
						' This is reset even on failure, so ImportTable calls made outside the
						' event are rejected.
						isImportTableValid = False
						myTransaction = Nothing
					End Try
				Finally
					destinationConnection.Close()
				End Try
			Finally
				If Not isSourceOpen Then mySourceConnection.Close()
			End Try
		Catch ex As Exception
			' Every failure, including argument and database errors, reaches the caller as a
			' MigrationException carrying the original as inner exception.
			Throw New MigrationException(ERRAPPENDTEXT & ex.Message, ex)
		End Try
	End Sub

	''' <summary>Importiert die Daten aus der Quelltabelle in die erzeugte Struktur.</summary>
	''' <param name="readSourceTableCommand">Das Command, welches die Daten in der Form anzeigt,
	''' in welcher sie importiert werden sollen.</param>
	''' <param name="destinationTableName">Der Name (im System, nicht sichtbarer Name) der Zieltabelle.</param>
	''' <remarks>Die Zielstruktur wird über <c>ApplicationDescription.Database.Tables</c> ausfindig gemacht.
	''' Ihre Spalten müssen in der gleichen Reihenfolge angegeben sein, wie sie im Designer aufgeführt werden.</remarks>
	Public Sub ImportTable(ByVal readSourceTableCommand As IDbCommand, ByVal destinationTableName As String)
		ImportTable(readSourceTableCommand, myApplicationDescription.Database.Tables(destinationTableName))
	End Sub

	''' <summary>Importiert die Daten aus der Quelltabelle in die erzeugte Struktur.</summary>
	''' <param name="readSourceTableCommand">Das Command, welches die Daten in der Form anzeigt,
	''' in welcher sie importiert werden sollen.</param>
	''' <param name="destinationTableName">Der Name (im System, nicht sichtbarer Name) der Zieltabelle.</param>
	''' <param name="rememberPrimaryKeys">True, um den Primary-Key zu speichern.</param>
	''' <remarks>Die Zielstruktur wird über <c>ApplicationDescription.Database.Tables</c> ausfindig gemacht.
	''' Ihre Spalten müssen in der gleichen Reihenfolge angegeben sein, wie sie im Designer aufgeführt werden.</remarks>
	Public Sub ImportTable(ByVal readSourceTableCommand As IDbCommand, ByVal destinationTableName As String, ByVal rememberPrimaryKeys As Boolean)
		ImportTable(readSourceTableCommand, myApplicationDescription.Database.Tables(destinationTableName), rememberPrimaryKeys)
	End Sub

	''' <summary>Importiert die Daten aus der Quelltabelle in die erzeugte Struktur.</summary>
	''' <param name="readSourceTableCommand">Das Command, welches die Daten in der Form anzeigt,
	''' in welcher sie importiert werden sollen.</param>
	''' <param name="destinationTableName">Der Name (im System, nicht sichtbarer Name) der Zieltabelle.</param>
	''' <param name="rememberPrimaryKeys">True, um den Primary-Key zu speichern.</param>
	''' <param name="style">Der Stil des Imports.</param>
	''' <remarks>Die Zielstruktur wird über <c>ApplicationDescription.Database.Tables</c> ausfindig gemacht.
	''' Ihre Spalten müssen in der gleichen Reihenfolge angegeben sein, wie sie im Designer aufgeführt werden.</remarks>
	Public Sub ImportTable(ByVal readSourceTableCommand As IDbCommand, ByVal destinationTableName As String, ByVal rememberPrimaryKeys As Boolean, ByVal style As DataAccessorImportStyle)
		ImportTable(readSourceTableCommand, myApplicationDescription.Database.Tables(destinationTableName), rememberPrimaryKeys, style)
	End Sub

	''' <summary>Importiert die Daten aus der Quelltabelle in die erzeugte Struktur.</summary>
	''' <param name="readSourceTableCommand">Das Command, welches die Daten in der Form anzeigt,
	''' in welcher sie importiert werden sollen.</param>
	''' <param name="destinationTable">Die Zieltabelle.</param>
	Public Sub ImportTable(ByVal readSourceTableCommand As IDbCommand, ByVal destinationTable As Table)
		ImportTable(readSourceTableCommand, destinationTable, True)
	End Sub

	''' <summary>Importiert die Daten aus der Quelltabelle in die erzeugte Struktur.</summary>
	''' <param name="readSourceTableCommand">Das Command, welches die Daten in der Form anzeigt,
	''' in welcher sie importiert werden sollen.</param>
	''' <param name="destinationTable">Die Zieltabelle.</param>
	''' <param name="rememberPrimaryKeys">True, um den Primary-Key zu speichern.</param>
	Public Sub ImportTable(ByVal readSourceTableCommand As IDbCommand, ByVal destinationTable As Table, ByVal rememberPrimaryKeys As Boolean)
		ImportTable(readSourceTableCommand, destinationTable, rememberPrimaryKeys, DataAccessorImportStyle.NormalInsertUpdate)
	End Sub

	''' <summary>Importiert die Daten aus der Quelltabelle in die erzeugte Struktur.</summary>
	''' <param name="readSourceTableCommand">Das Command, welches die Daten in der Form anzeigt,
	''' in welcher sie importiert werden sollen.</param>
	''' <param name="destinationTable">Die Zieltabelle.</param>
	''' <param name="rememberPrimaryKeys">True, um den Primary-Key zu speichern.</param>
	''' <param name="style">Der Stil des Imports.</param>
	Public Sub ImportTable(ByVal readSourceTableCommand As IDbCommand, ByVal destinationTable As Table, ByVal rememberPrimaryKeys As Boolean, ByVal style As DataAccessorImportStyle)
		' After an abort, later calls return without raising BeginTableImport or
		' EndImportTable.
		If isMigrationAborted Then Return
		' isImportTableValid is True only while Migrate raises ImportData.
		If Not isImportTableValid Then Throw New MigrationException("ImportTable kann nur innerhalb des Events ImportData aufgerufen werden.")
		If readSourceTableCommand Is Nothing Then Throw New ArgumentNullException("readSourceTableCommand")
		If destinationTable Is Nothing Then Throw New ArgumentNullException("destinationTable")
		OnBeginTableImport(New BeginTableImportEventArgs(destinationTable.FriendlyName))
		Dim rowsImported As Integer
		Dim skippedRows As Integer
		' If the handler aborts on this first status call, nothing is read, but EndImportTable
		' is still raised with zero counts.
		If OnDisplayStatus(destinationTable.FriendlyName, 0, 0) Then
			Dim da As DataAccessor
			If style = DataAccessorImportStyle.ImportByImportIndex Then
				da = New DataAccessor(myDBFactory, destinationTable.GetByImportKeyView, DataAccessorImportStyle.ImportByImportIndex)
			Else
				da = New DataAccessor(myDBFactory, destinationTable.EditView, style)
			End If
			' Business rules are switched off for imported rows. Row validators follow
			' RowValidatorsEnabled.
			da.FieldBasedBusinessRulesEnabled = False
			da.RowBasedBusinessRulesEnabled = False
			da.RowValidatorsEnabled = myRowValidatorsEnabled
			' The command always runs on the migrator's source connection, whatever connection
			' the caller set.
			readSourceTableCommand.Connection = mySourceConnection
			' A value of 0 leaves the existing timeouts of the command and the DataAccessor
			' unchanged.
			If myCommandTimeoutSeconds > 0 Then
				readSourceTableCommand.CommandTimeout = myCommandTimeoutSeconds
				da.CommandTimeoutSeconds = myCommandTimeoutSeconds
			End If
			Dim dr As IDataReader = readSourceTableCommand.ExecuteReader()
			Try
				Dim saveCount As Integer
				Dim sourceValues() As Object = Nothing
				Dim newRow As DataRow
				Dim saveRow As Boolean
				' And evaluates both operands, so Read is called even when an abort has been
				' flagged.
				While dr.Read() And Not isMigrationAborted

					' Zeile lesen
					If sourceValues Is Nothing Then ReDim sourceValues(dr.FieldCount - 1)
					dr.GetValues(sourceValues)

					' Neue Zeile erzeugen
					newRow = da.NewRow()

					' Flag setzen, dass Record gespeichert werden soll
					saveRow = True

					' GUIDs anpassen
					For i As Integer = 2 To destinationTable.Fields.Count - 1 Step 1
						If TypeOf destinationTable.Fields(i) Is FieldTypes.ReferenceField Then

							' Referenz-ID bestimmen
							If Convert.IsDBNull(sourceValues(i - 1)) Then
								newRow(i) = DBNull.Value
							Else
								' Löst über Hash-Table überstzten Wert auf
								newRow(i) = GetCachedPrimaryKey( _
									DirectCast(destinationTable.Fields(i), FieldTypes.ReferenceField).MasterTable, _
									sourceValues(i - 1))
							End If

							' Ist Null-Value in not Nullable Feld
							If mySkipEmptyReferences AndAlso Convert.IsDBNull(newRow(i)) AndAlso Not destinationTable.Fields(i).IsNullable Then
								saveRow = False
								skippedRows += 1
								Exit For
							End If

							' Zuweisung ist handled
							Continue For
						End If

                           ' String kann formatiert werden
                           If myStringHandling <> StringHandlingOption.Copy AndAlso TypeOf destinationTable.Fields(i) Is FieldTypes.StringField AndAlso Not Convert.IsDBNull(sourceValues(i - 1)) Then
                               Dim stringValue As String = sourceValues(i - 1).ToString().Trim()
                               If stringValue.Length = 0 AndAlso myStringHandling = StringHandlingOption.TrimAndNullEmptyStrings Then
                                   newRow(i) = DBNull.Value
                               Else
                                   newRow(i) = stringValue
                               End If
                               Continue For
                           End If

						' Aktuell bearbeitetes Feld kopieren
						newRow(i) = sourceValues(i - 1)

					Next

					If saveRow Then
						da.Data.Tables(0).Rows.Add(newRow)
						If rememberPrimaryKeys Then
							' In ImportByImportIndex style the row is saved at once, before
							' its key is read from newRow(0) and stored.
							If style = DataAccessorImportStyle.ImportByImportIndex Then
								da.SaveData(myTransaction, True)
							End If

							' newRow(0) is read as the new Guid key. A repeated source key
							' overwrites the earlier mapping.
							StorePrimaryKey(destinationTable, sourceValues(0), DirectCast(newRow(0), Guid))
						End If
						rowsImported += 1
						' Example with RowsPerSave = 1000 and 2500 rows: saves happen at 1000
						' and 2000, and the remaining 500 are saved after the loop. An abort
						' set by the status handler ends the loop on the next check.
						If rowsImported Mod myRowsPerSave = 0 Then
							da.SaveData(myTransaction)
							da.ClearData()
							OnDisplayStatus(destinationTable.FriendlyName, rowsImported, skippedRows)
							' SavesPerTransaction = 0 keeps the whole Migrate call in one
							' transaction. With 3, a commit happens after every third batch,
							' which is 3000 rows at the default size. Rows committed this way
							' stay in place even if Migrate later rolls back.
							If SavesPerTransaction > 0 Then
								saveCount += 1
								If saveCount = SavesPerTransaction Then
									CommitAndReopenTransaction()
									saveCount = 0
								End If
							End If
						End If
					End If
				End While
			Finally
				dr.Close()
			End Try
			' After an abort, rows still held in da are not saved. Migrate then rolls back
			' only the transaction that is still open.
			If Not isMigrationAborted Then
				da.SaveData(myTransaction)
				OnDisplayStatus(destinationTable.FriendlyName, rowsImported, skippedRows)
				If SavesPerTransaction > 0 Then
					' Each table ends with a commit when SavesPerTransaction is above 0, so
					' the next table starts in a new transaction.
					CommitAndReopenTransaction()
				End If
			End If
		End If
		OnEndImportTable(New EndImportTableEventArgs(destinationTable.FriendlyName, rowsImported, skippedRows))
	End Sub

	''' <summary>Liefert die Transaktion, in welcher das Schreiben in die neue Datenbank abläuft.</summary>
	Public ReadOnly Property Transaction() As IDbTransaction
		Get
			Return myTransaction
		End Get
	End Property

	''' <summary>Legt fest, ob leere Besitzerreferenzen, die nicht NULL zulassen, ohne Fehlermeldung
	''' übergangen werden sollen.</summary>
	Public Property SkipEmptyReferences() As Boolean
		Get
			Return mySkipEmptyReferences
		End Get
		Set(ByVal value As Boolean)
			mySkipEmptyReferences = value
		End Set
	End Property

	Public ReadOnly Property DBFactory() As IDBFactory
		Get
			Return myDBFactory
		End Get
	End Property

	''' <summary>Legt fest, wie Strings vom DataMigrator behandelt werden</summary>
	''' <remarks>Strings sind Standardmässig einfach kopiert worden. Es ist nun aber auch eine</remarks>
	Public Property StringHandling() As StringHandlingOption
		Get
			Return myStringHandling
		End Get
		Set(ByVal value As StringHandlingOption)
			myStringHandling = value
		End Set
	End Property

	''' <summary>Aktiviert oder deaktiviert alle Validatoren für Zeilen beim Importieren von Datenzeilen</summary>
	''' <remarks>Einige Validatoren sind beim Import in die neue auch schon durchgeführt werden, haben
	''' beim Import mit den DataMigrator aber keine Auswirkung. Sie berücksichtigen nur die aktuellen Daten
	''' im Edit-View der Tabelle. Hier kann man nun diesen Flag abschalten, dass z.B.Unique-Index Prüfungen
	''' nicht durchgeführt, so sie die Daten sowieso schon in der Quelle erfüllt haben</remarks>
	Public Property RowValidatorsEnabled() As Boolean
		Get
			Return myRowValidatorsEnabled
		End Get
		Set(ByVal value As Boolean)
			myRowValidatorsEnabled = value
		End Set
	End Property

	''' <summary>Diese Funktion schlägt einen Primary-Key in der neuen Datenbank aufgrund
	''' des Werts in der alten nach.</summary>
	''' <returns>Der in der neuen Datenbank verwendete Primary-Key wird zureückgegeben.
	''' Ist noch kein passender vorhanden, wird Null zurückgegeben.</returns>
	Public Function TranslateKey(ByVal table As Table, ByVal sourceKey As Object) As Guid?
		' Returns Nothing for an unknown key. Throws MigrationException if no keys were ever
		' stored for the table.
		Dim value As Object = GetCachedPrimaryKey(table, sourceKey)
		If Convert.IsDBNull(value) Then
			Return Nothing
		Else
			Return CType(value, Guid)
		End If
	End Function

	''' <summary>Speichert den Primary-Key ab, damit für Referenzfelder die Referenzen aufgelöst werden können.</summary>
	Public Sub StorePrimaryKey(ByVal destinationTable As Table, ByVal sourceValue As Object, ByVal destinationValue As Guid)
		If destinationTable Is Nothing Then Throw New ArgumentNullException("destinationTable")
		' Null, DBNull and an empty Guid are rejected, so the cache never maps to or from
		' them.
		If sourceValue Is Nothing OrElse Convert.IsDBNull(sourceValue) Then Throw New ArgumentNullException("sourceValue")
		If destinationValue = Guid.Empty Then Throw New ArgumentNullException("destinationValue")

		Dim pkHashTable As Dictionary(Of Object, Guid)

		If primaryKeyHashTableByTable.ContainsKey(destinationTable) Then
			pkHashTable = primaryKeyHashTableByTable.Item(destinationTable)
		Else
			pkHashTable = New Dictionary(Of Object, Guid)
			primaryKeyHashTableByTable.Item(destinationTable) = pkHashTable
		End If

		If UsePrimaryKeySourceStringsInUpperCase Then
			Dim aString As String = TryCast(sourceValue, String)
			If aString IsNot Nothing Then
				sourceValue = aString.ToUpper()
			End If
		End If

		pkHashTable.Item(sourceValue) = destinationValue

	End Sub

	''' <summary>Set to false to store the primary key mapping in text case sensitive form.</summary>
	Public Property UsePrimaryKeySourceStringsInUpperCase As Boolean

	#Region " Nested Types "

	''' <summary>Liefert die EventArgs einer ImportData-Benachrichtigung.</summary>
	Public Class ImportDataEventArgs
		Inherits EventArgs

		Private mySourceConnection As IDbConnection
		Private myIsMigrationFinished As Boolean

		Public Sub New(ByVal sourceConnection As IDbConnection)
			If sourceConnection Is Nothing Then
				Throw New ArgumentNullException("sourceConnection")
			End If
			mySourceConnection = sourceConnection
		End Sub

		''' <summary>Liefert die Datenbankverbindung zur Lese-Datenbank.</summary>
		Public ReadOnly Property SourceConnection() As IDbConnection
			Get
				Return mySourceConnection
			End Get
		End Property
		''' <summary>Legt fest, ob die Migration nun erledigt ist und die bereits vorgenommenen
		''' Änderungen übernommen werden sollen.</summary>
		Public Property IsMigrationFinished() As Boolean
			Get
				Return myIsMigrationFinished
			End Get
			Set(ByVal value As Boolean)
				myIsMigrationFinished = value
			End Set
		End Property
	End Class

	''' <summary>Liefert die EventArgs einer BeginTableImport- Benachrichtigung.</summary>
	Public Class BeginTableImportEventArgs
		Inherits System.EventArgs

		Private myDestinationTableName As String
		Public Sub New(ByVal DestinationTableName As String)
			' An empty name is rejected with ArgumentNullException as well.
			If DestinationTableName Is Nothing OrElse DestinationTableName.Length = 0 Then
				Throw New ArgumentNullException("destinationTableName")
			End If
			myDestinationTableName = DestinationTableName
		End Sub

		''' <summary>Liefert den Namen der Zieltabelle. Es wird der Friendlyname der Tabelle zurückgegeben.</summary>
		Public ReadOnly Property DestinationTableName() As String
			Get
				Return myDestinationTableName
			End Get
		End Property
	End Class

	''' <summary>Liefert die EventArgs einer EndImportTable-Benachrichtigung.</summary>
	Public Class EndImportTableEventArgs
		Inherits BeginTableImportEventArgs


		Private myRowCount As Integer
		Private mySkippedRows As Integer

		''' <summary>
		''' Because DisplayStatusEventArgs inherits from this class, status counts must also be
		''' non-negative.
		''' </summary>
		Public Sub New(ByVal DestinationTableName As String, ByVal rowCount As Integer, ByVal skippedRows As Integer)
			MyBase.New(DestinationTableName)
			If rowCount < 0 Then
				Throw New ArgumentOutOfRangeException("rowCount", "rowCount darf nicht negativ sein.")
			End If
			If skippedRows < 0 Then
				Throw New ArgumentOutOfRangeException("skippedRows", "skippedRows darf nicht negativ sein.")
			End If
			myRowCount = rowCount
			mySkippedRows = skippedRows
		End Sub

		''' <summary>Liefert die Anzahl verarbeiteter Datenzeilen.</summary>
		Public ReadOnly Property RowCount() As Integer
			Get
				Return myRowCount
			End Get
		End Property
		''' <summary>Liefert die Anzahl übergangener Datenzeilen.</summary>
		Public ReadOnly Property SkippedRows() As Integer
			Get
				Return mySkippedRows
			End Get
		End Property
	End Class

	''' <summary>Liefert die EventArgs einer DisplayStatus- Benachrichtigung.</summary>
	Public Class DisplayStatusEventArgs
		Inherits EndImportTableEventArgs

		Private myAbort As Boolean

		Public Sub New(ByVal DestinationTableName As String, ByVal rowCount As Integer, ByVal skippedRows As Integer)
			MyBase.New(DestinationTableName, rowCount, skippedRows)
		End Sub

		''' <summary>Ist auf True zu setzen, wenn die Migration abgebrochen werden soll.</summary>
		''' <value>Wird durch das Event DisplayStatus abgefragt.</value>
		Public Property Abort() As Boolean
			Get
				Return myAbort
			End Get
			Set(ByVal value As Boolean)
				myAbort = value
			End Set
		End Property
	End Class

	''' <summary>
	''' Applies only to StringField values. Reference and other fields are unaffected.
	''' </summary>
	Public Enum StringHandlingOption
		''' <summary>Strings werden einfach einmal Zeichen einzeln kopiert</summary>
		Copy

		''' <summary>Strings werden am Anfang und am Ende von Leerzeichen etc. bereinigt</summary>
		Trim

		''' <summary>Strings werden bereinigt und leere Strings werden auf NULL gesetzt</summary>
		TrimAndNullEmptyStrings

	End Enum

	#End Region

End Class
