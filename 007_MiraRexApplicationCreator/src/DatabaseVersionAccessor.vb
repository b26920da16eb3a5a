' Works out, when constructed, how the database's stored schema versions compare with the
' application's versioning scopes and which update packages apply. The constructor checks the
' application description, builds a DataAccessor over the database version view and runs
' CheckDatabaseState. That method first tests a connection, then reads one version row per scope.
' The results stay in DatabaseState, UpdatesToApply, TablesMustBeCreated and
' DatabaseCheckException for the caller to read. SetCurrentDatabaseVersion later rewrites the
' stored version rows to the application's versions inside a caller's transaction.
Imports MiraRex.Utilities

Public Class DatabaseVersionAccessor
  Dim myApplicationDescription As ApplicationDescription
  Dim myDBFactory As IDBFactory
  Dim myAccessor As DataAccessor

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Function IsDatabaseReachable() As Boolean
    ' Opens and closes a fresh connection only as a test. On failure the error is kept in
    ' myDatabaseCheckException and CheckDatabaseState does nothing more, so DatabaseState stays
    ' DatabaseNotAccessible.
    Dim Connection As IDbConnection = myDBFactory.CreateConnection()
    Try
      Connection.Open()
      Connection.Close()
      Return True
    Catch LastException As Exception
      myDatabaseCheckException = LastException
      Connection.Close()
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Only MarkDatabaseForFullCreation sets this flag, so it is True only when no usable version
  ''' data was found.
  ''' </summary>
  Dim myTablesMustBeCreated As Boolean = False

  ''' <summary>
  ''' Creates an internal collection of updates as if every update that is defined as of 
  ''' the applications version has to be applied to the database, and sets the database state 
  ''' to DatabaseIsOlderThanApplication, but does not use the database.
  ''' </summary>
  Private Sub MarkDatabaseForFullCreation()
    'First mark tables for creation
    myTablesMustBeCreated = True
    'Second prepare updates (to create Supports objects)
    'In this case every update package is needed.
    For Each VersioningScope In myApplicationDescription.VersioningScopes
      For Each UpdatePackage In VersioningScope.UpdatePackages
        'pre-set the flag to be optically convinient when debugging
        UpdatePackage.MustBeAppliedToDatabase = False
        ' Every package of every scope is added, since an empty database needs them all.
        ' MustBeAppliedToDatabase stays False on these packages, and TablesMustBeCreated signals
        ' the full creation instead.
        myUpdatesToApply.Add(UpdatePackage)
      Next
    Next
    'Sort all packages
    myUpdatesToApply.SortInApplicableOrder()
    myDatabaseState = DatabaseVersionState.DatabaseIsOlderThanApplication
  End Sub

  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
  Private Sub CheckDatabaseState()
    If IsDatabaseReachable() Then
      Try
        'Get current database version
        myAccessor.LoadData()
      Catch LastException As Exception
        myDatabaseCheckException = LastException
        MarkDatabaseForFullCreation()
        Exit Sub
      End Try
      Try
        ' Version data is expected as exactly one table with at least one row. Anything else, such
        ' as an empty view, is treated as a fresh database.
        If (myAccessor.Data.Tables.Count = 1) _
        AndAlso (myAccessor.Data.Tables(0).Rows.Count > 0) _
        Then 'Database version data has been found
          'Analyze current database version
          If (myAccessor.Data.Tables(0).Rows.Count > myApplicationDescription.VersioningScopes.Count) Then
            myDatabaseState = DatabaseVersionState.DatabaseIsNewerThanApplication
          Else
            myDatabaseState = DatabaseVersionState.DatabaseIsOK
            Dim DBRow As DataRow
            Dim DatabaseVersion As Integer
            'Append updates
            Dim UpdatePackage As UpdatePackage
            For Each VersioningScope In myApplicationDescription.VersioningScopes
              DBRow = myAccessor.FindRow(VersioningScope.ID)
              If DBRow Is Nothing Then
                ' A stored DatabaseVersion n means the first n-1 packages of that scope are
                ' applied. A scope with no row is taken as version 1, meaning none are applied.
                DatabaseVersion = 1   'VersionScope not found, assume default value for DatabaseVersion
              Else
                DatabaseVersion = CInt(DBRow("DatabaseVersion"))
              End If
              ' The largest version the application can know is its package count plus one. With 3
              ' packages, a stored 5 is newer, so all collected packages are dropped and the loop
              ' stops.
              If (DatabaseVersion > VersioningScope.UpdatePackages.Count + 1) Then
                myDatabaseState = DatabaseVersionState.DatabaseIsNewerThanApplication
                myUpdatesToApply.Clear()
                Exit For
              Else
                For PackageIndex As Integer = 0 To VersioningScope.UpdatePackages.Count - 1
                  UpdatePackage = VersioningScope.UpdatePackages(PackageIndex)
                  ' The package at index i is needed when i+2 exceeds the stored version. With
                  ' version 2 and 3 packages, index 0 gives 2>2, false, while indexes 1 and 2 are
                  ' true. Every package is added regardless, so sorting sees the whole set.
                  UpdatePackage.MustBeAppliedToDatabase = ((PackageIndex + 2) > DatabaseVersion)
                  If UpdatePackage.MustBeAppliedToDatabase Then
                    myDatabaseState = DatabaseVersionState.DatabaseIsOlderThanApplication
                  End If
                  myUpdatesToApply.Add(UpdatePackage)
                Next
              End If
            Next
            myUpdatesToApply.SortInApplicableOrder()
          End If
        Else
          MarkDatabaseForFullCreation()
        End If
      Catch TheException As Exception
        ' Any other failure while analysing is logged with the database name and marks the
        ' database as not accessible.
        Logging.Log( _
          New DatabaseVersionException( _
            String.Format( _
              "Beim Abfragen der Datenbankversion von {0} ist ein Fehler aufgetreten.", _
              myApplicationDescription.Database.Name _
            ), TheException _
          ) _
        )
        myDatabaseCheckException = TheException
        myDatabaseState = DatabaseVersionState.DatabaseNotAccessible
      End Try
    End If
  End Sub

  Private Sub Init( _
    ByVal applicationDescription As ApplicationDescription, _
    ByVal dbFactory As IDBFactory _
  )
    If applicationDescription Is Nothing Then
      Throw New ArgumentNullException("applicationDescription")
    End If
    If dbFactory Is Nothing Then
      Throw New ArgumentNullException("dbFactory")
    End If
    'Ensure that neccessary values are loaded
    applicationDescription.IsReady = True
    'Now check it
    applicationDescription.Check()
    ' The fields must be assigned before CheckDatabaseState, which reads all three.
    myApplicationDescription = applicationDescription
    myDBFactory = dbFactory
    myAccessor = New DataAccessor(myDBFactory, myApplicationDescription.Database.DatabaseVersionView)
    CheckDatabaseState()
  End Sub

  Public Sub New( _
    ByVal applicationDescription As ApplicationDescription, _
    ByVal dbFactory As IDBFactory _
  )
    Me.Init(applicationDescription, dbFactory)
  End Sub

  ''' <summary>
  ''' This list is filled only during construction, by either the full-creation path or the
  ''' per-scope analysis.
  ''' </summary>
  Dim myUpdatesToApply As New NeededUpdatePackageCollection()
  Public ReadOnly Property UpdatesToApply() As NeededUpdatePackageCollection
    Get
      Return myUpdatesToApply
    End Get
  End Property

  Public ReadOnly Property TablesMustBeCreated() As Boolean
    Get
      Return myTablesMustBeCreated
    End Get
  End Property

  Public ReadOnly Property SupportObjectsMustBeCreated() As Boolean
    Get
      ' True both for full creation and for a partial update, because both set
      ' DatabaseIsOlderThanApplication.
      Return (Me.DatabaseState = DatabaseVersionState.DatabaseIsOlderThanApplication)
    End Get
  End Property

  Public Enum DatabaseVersionState
    DatabaseNotAccessible = 0
    DatabaseIsOlderThanApplication
    DatabaseIsOK
    DatabaseIsNewerThanApplication
  End Enum

  ''' <summary>
  ''' Stays at this value when the connection test fails.
  ''' </summary>
  Dim myDatabaseState As DatabaseVersionState = DatabaseVersionState.DatabaseNotAccessible
  Public ReadOnly Property DatabaseState() As DatabaseVersionState
    Get
      Return myDatabaseState
    End Get
  End Property

  Public Sub SetCurrentDatabaseVersion(ByVal transaction As IDbTransaction)
    ' The load and both saves run in the caller's transaction. All old version rows are deleted
    ' and saved before the new rows are added.
    myAccessor.LoadData(transaction)
    'Delete all present version info.
    For Each Row As DataRow In myAccessor.Data.Tables(0).Rows
      Row.Delete()
    Next
    myAccessor.SaveData(transaction, True)
    Dim LastUniqueness As Integer = 0
    Dim VersionInfo As DataRow
    For Each VersioningScope In myApplicationDescription.VersioningScopes
      VersionInfo = myAccessor.NewRow()
      VersionInfo.Item("ID") = VersioningScope.ID
      VersionInfo.Item("Uniqueness") = LastUniqueness
      ' Each scope is recorded as fully applied, with Uniqueness counting up from 0. For example,
      ' scopes with 2 and 0 packages give the rows (ID, 0, 3) and (ID, 1, 1). DatabaseState and
      ' UpdatesToApply are not changed.
      VersionInfo.Item("DatabaseVersion") = VersioningScope.UpdatePackages.Count + 1
      myAccessor.AddRow(VersionInfo)
      LastUniqueness += 1
    Next
    myAccessor.SaveData(transaction, True)
  End Sub

  ''' <summary>
  ''' Stays Nothing when every check succeeds. Otherwise it holds the exception from the last failed
  ''' step.
  ''' </summary>
  Dim myDatabaseCheckException As Exception
  Public ReadOnly Property DatabaseCheckException() As Exception
    Get
      Return myDatabaseCheckException
    End Get
  End Property
End Class
