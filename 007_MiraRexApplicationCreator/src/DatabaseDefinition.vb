' Holds the definition of one database inside an ApplicationDescription: its tables, views,
' procedures and arbitrary restrictions, plus a built-in system table that stores the database
' version. Optional features (ad-hoc analysis, procedure invocations, data change requests,
' reminders, a procedure invocation log) are added by Add or Enable methods. These either put the
' new table straight into Tables or, when an UpdatePackage is given, record an AddTable action in
' that package. Each feature keeps what it creates in a private field that a read-only property
' exposes. Check validates tables, their reference order, views and procedures, then moves the
' invocation-group procedure to the end of Procedures. RegisterVersioningScopes seeds the
' application's own update packages once and then passes registration on to every table.
Option Strict On
Option Explicit On
Option Infer Off

Imports MiraRex.Utilities

Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.ApplicationCreator.DataChangeRequests
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.ProcedureTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.UpdateActions
Imports MiraRex.ApplicationCreator.RowRestrictionExpressions
Imports MiraRex.ApplicationCreator.RuntimeCalculatorTypes

''' <summary>
'''   Ermöglicht das Konstruieren eines RDBMS.
''' </summary>
Public Class DatabaseDefinition
    Inherits ParentedNamedObject(Of ApplicationDescription)
    Implements ICheckable, IVersionable

    ''' <summary>
    ''' Creates the database with one built-in system table, named by DatabaseVersionTableName,
    ''' which holds the fields Uniqueness and DatabaseVersion. It also creates an edit view over
    ''' that table, which DatabaseVersionView exposes.
    ''' </summary>
    Public Sub New(ByVal name As String)

        MyBase.New(name)

        ' Tabelle zur Versionsnummer-Speicherung hinzufügen
        databaseVersionTable = Me.Tables.Add(DatabaseVersionTableName)
        With databaseVersionTable
            .SetSystemTable()

            ' Uniqueness is indexed and marked as row-describing, and it is given the range
            ' arguments 0 and 0 here. The first update package seeded in RegisterVersioningScopes
            ' changes this field's range to 0 to 255 through ChangeIntegerFieldRange.
            .Fields.Add(New IntegerField("Uniqueness", False, 0, 0, 0)).CreateIndex(True).SetRowDescribing()
            ' The version number field takes the bounds 0 and Int32.MaxValue, with 0 as its last
            ' argument.
            .Fields.Add(New IntegerField("DatabaseVersion", False, 0, Int32.MaxValue, 0))

            ' Assigns the backing field of the read-only auto property; this is the only place it
            ' is set.
            _DatabaseVersionView = .AddEditView()
        End With
    End Sub

    ''' <summary>
    ''' Die Tabellen dieser Datenbank.
    ''' </summary>
    Public ReadOnly Property Tables As TableCollection = New TableCollection(True, Me)

    ''' <summary>
    ''' Die Views dieser Datenbank.
    ''' </summary>
    Public ReadOnly Property Views As ViewCollection = New ViewCollection(True, Me)

    ''' <summary>
    ''' Die Prozeduren dieser Datenbank.
    ''' </summary>
    Public ReadOnly Property Procedures As ProcedureCollection = New ProcedureCollection(True, Me)

    ''' <summary>
    '''  Für die Datenbank definierten <see cref="ArbitraryRestriction"/>s.
    ''' </summary>
    Public ReadOnly Property ArbitraryRestrictions As ArbitraryRestrictionCollection = New ArbitraryRestrictionCollection(True, Me)

#Region "Versionsinformationen"
    ''' <summary>
    '''   Name der Tabelle in der die Datenbankversion gespeichert wird. 
    ''' </summary>
    Public Const DatabaseVersionTableName As String = "DatabaseVersion"

    ''' <summary>
    '''   Name der Datenbankversionsfelder (gleich in beiden Tabellen).
    ''' </summary>
    Public Const DatabaseVersionFieldName As String = "DatabaseVersion"

    ''' <summary>
    '''   Tabelle die die aktuelle Datenbankversion enthält.
    ''' </summary>
    Private databaseVersionTable As Table

    ''' <summary>
    '''   Liefert zu Zwecken der internen Verwendung die View mit der Versionsnummer.
    ''' </summary>
    Public ReadOnly Property DatabaseVersionView As View

#End Region

    ''' <summary>
    '''   Liefert eine Aufzählung aller Tabellen in Anlege-Reihenfolge.
    ''' </summary>
    ''' <remarks>
    '''   Die Rückgabetabelle steht dann in Anlege-Reihenfolge, da jede Tabelle nur die vorherigen Tabellen
    '''   referenziert, oder bereits vorhandene Tabellen.
    ''' </remarks>
    Public Function TablesInCreatableOrder() As TableCollection
        ' Holds the result as it grows pass by pass; the outer loop stops once it holds as many
        ' tables as Me.Tables.
        Dim resultTables As New TableCollection(False, Me)

        ' Each pass scans all tables and adds every table whose reference fields point only at
        ' itself or at tables already in the result. Example with Me.Tables in the order C, B, A,
        ' where C references B and B references A: pass 1 adds only A, pass 2 adds B, pass 3 adds
        ' C, which gives A, B, C.
        While resultTables.Count <> Me.Tables.Count
            Dim changed As Boolean = False

            ' Tables added earlier in the same pass already count as available. With the order A,
            ' B, C in the example above, a single pass would finish.
            For Each table As Table In Me.Tables
                If Not resultTables.Contains(table) Then
                    Dim ok As Boolean = True

                    ' ok stays True for a table without reference fields. Each reference field to
                    ' another table sets ok to False until its master table is found in the
                    ' result, and the first unresolved field ends the field scan for that table.
                    For Each field1 As Field In table.Fields
                        If TypeOf field1 Is ReferenceField Then
                            Dim refField As ReferenceField = DirectCast(field1, ReferenceField)

                            ' A reference to the table itself is skipped, so a self-reference
                            ' never blocks ordering.
                            If refField.MasterTable IsNot table Then
                                ok = False
                                For Each previousTable As Table In resultTables
                                    If refField.MasterTable Is previousTable Then
                                        ok = True
                                        Exit For
                                    End If
                                Next
                            End If

                            If Not ok Then
                                Exit For
                            End If
                        End If
                    Next
                    If ok Then
                        resultTables.Add(table)
                        changed = True
                    End If
                End If
            Next
            ' A pass that adds nothing means the remaining tables wait on each other, for example
            ' A references B and B references A. A master table that is not in Me.Tables at all
            ' also never enters the result, so it ends here with the same exception.
            If Not changed Then
                Throw New InvalidOperationException("Die Tabellenreferenzen führen zu einer Zirkelreferenz.")
            End If
        End While

        Return resultTables
    End Function


    ''' <summary>
    ''' Liefert eine Aufzählung aller Tabellen in alphabetischer Reihenfolge der Namen.
    ''' </summary>
    Public Function TablesInFriendlyNameOrder() As Table()
        ' The sort key is FriendlyName, a tab, then Name, so tables with equal friendly names fall
        ' back to ordering by Name.
        Dim sortFriendly(Me.Tables.Count - 1) As String
        Dim tableArray(Me.Tables.Count - 1) As Table

        For i As Integer = 0 To Me.Tables.Count - 1
            sortFriendly(i) = Me.Tables(i).FriendlyName & vbTab & Me.Tables(i).Name
            tableArray(i) = Me.Tables(i)
        Next

        ' Array.Sort with a keys array and an items array reorders tableArray in step with the
        ' sorted keys, so the returned tables follow key order.
        Array.Sort(sortFriendly, tableArray)

        Return tableArray
    End Function


    ''' <summary>
    '''   Nimmt Konsistenzprüfungen vor.
    ''' </summary>
    ''' <exception cref="ApplicationDescriptionCheckException">
    '''   Eingegebene Datenbankdefinition nicht schlüssig.
    ''' </exception>
    Friend Sub Check() Implements ICheckable.Check
        Dim table As Table
        ' Every table validates itself before the ordering, view and procedure checks run.
        For Each table In Me.Tables
            table.Check()
        Next

        ' The call is made for its check: TablesInCreatableOrder throws InvalidOperationException
        ' when table references form a cycle, so Check fails on circular references.
        Dim checkOrderResult As TableCollection = TablesInCreatableOrder()

        Dim view As View
        For Each view In Me.Views
            ' Views are checked after all tables, so a view check runs against tables that have
            ' already passed their own checks.
            view.Check()
        Next

        ' Procedures are checked as a whole collection rather than one by one here.
        Me.Procedures.Check()

        Dim executeProcedureInvocationGroupProcedure As ExecuteProcedureInvocationGroupProcedure =
            Me.ExecuteProcedureInvocationGroupProcedure
        ' The procedure is Nothing unless an AddProcedureInvocationTables overload has run.
        ' Otherwise it is moved with Count as the target position, which lies past the last
        ' procedure, so it ends up after every other procedure.
        If executeProcedureInvocationGroupProcedure IsNot Nothing Then
            Me.Procedures.MoveBefore(
                Me.Procedures.IndexOf(executeProcedureInvocationGroupProcedure), Me.Procedures.Count)
        End If
    End Sub


    ''' <summary>
    ''' Walks every table that is neither a system table nor in exceptionTables and lets each table
    ''' mark its matching fields. The result is the sum of the counts the tables report. A Nothing
    ''' exceptionTables excludes no table, and a Nothing fieldName is passed on as an empty string.
    ''' </summary>
    Public Function SetFieldsShouldNotBeModified(ByVal fieldName As String,
                                                 ByVal fieldType As Type, ByVal exceptionTables() As Table,
                                                 ByVal exceptionTargetTables() As Table,
                                                 ByVal exceptionFields() As Field) As Integer

        If fieldName Is Nothing Then
            fieldName = String.Empty
        End If

        ' Integer starts at 0, so when no table qualifies the result is 0.
        Dim returnValue As Integer
        For Each table As Table In Me.Tables
            If Not table.IsSystemTable AndAlso (exceptionTables Is Nothing OrElse
                                                Array.IndexOf(exceptionTables, table) < 0) Then
                returnValue += table.SetFieldsShouldNotBeModified(fieldName, fieldType,
                                                                  exceptionTargetTables, exceptionFields)
            End If
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' Runs the same walk as SetFieldsShouldNotBeModified, limited to fields of type ReferenceField
    ''' by passing that Type.
    ''' </summary>
    Public Function SetReferenceFieldsShouldNotBeModified(ByVal fieldName As String,
                                                          ByVal exceptionTables() As Table,
                                                          ByVal exceptionTargetTables() As Table,
                                                          ByVal exceptionFields() As Field) As Integer

        Return Me.SetFieldsShouldNotBeModified(fieldName, GetType(ReferenceField),
                                               exceptionTables, exceptionTargetTables, exceptionFields)

    End Function

    Public Sub InvalidateDynamicFieldCaches()
        ' Delegates to the table collection, which handles the dynamic field caches of all tables.
        Me.Tables.InvalidateDynamicFieldCaches()
    End Sub

    ''' <summary>
    ''' Aktualisiert die dynamischen Feldwerte aller Tabellen.
    ''' </summary>
    ''' <param name="transaction">Optional: Die Datenbank-Transaktion, in deren Kontext die Aktualisierung durchzuführen ist.</param>
    Public Sub RefreshDynamicFields(ByVal transaction As System.Data.IDbTransaction)
        Me.Tables.RefreshDynamicFields(transaction)
    End Sub

    Public Sub RegisterVersioningScopes(ByVal application As ApplicationDescription) Implements IVersionable.RegisterVersioningScopes

        ' Seeds the application's own versioning scope only while it holds no packages, so a
        ' repeated call does not add the list a second time.
        If application.ApplicationCreatorVersioningScope.UpdatePackages.Count = 0 Then
            ' The first package carries the only update action in this list, which widens the
            ' Uniqueness field of the version table to 0 to 255. The packages that follow are
            ' added empty, in this fixed order.
            Dim newUpdatePackage As UpdatePackage = New UpdatePackage(New Date(632904037800000000))
            ' Finds the version table and its field by name; "DatabaseVersion" equals
            ' DatabaseVersionTableName. DirectCast throws InvalidCastException if the field is not
            ' an IntegerField.
            newUpdatePackage.UpdateActions.Add(New ChangeIntegerFieldRange(DirectCast(Me.Tables("DatabaseVersion").Fields("Uniqueness"), IntegerField), 0, 255))

            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(newUpdatePackage)
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633024888000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633025938000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633054091800000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633068995800000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633077478000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633267792000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633273048000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633334491000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633453423000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633478383000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633478470000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633546732000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633702240000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633777552000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(633850101000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(634188678000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(634333743000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(634573287000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(634644966000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(634862619000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(635247972000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(635325036000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(635966778000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(636670140000000000)))
            application.ApplicationCreatorVersioningScope.UpdatePackages.Add(New UpdatePackage(New Date(637198938000000000)))
        End If

        'Registrierungsweitergabe an jede registrierungspflichtige Tabelle weitergeben
        For Each table As Table In Me.Tables
            ' Runs on every call, even when the packages were already present, so each table
            ' registers its own versioning scopes every time.
            table.RegisterVersioningScopes(application)
        Next
    End Sub


#Region "Adhoc analysis"

    ''' <summary>
    ''' Tabelle, die Ad-hoc-Analysen speichert.
    ''' </summary>
    Private myAdHocAnalysisTable As AdHocAnalysisQueryDefinitionTable

    Private Sub CompleteAdHocAnalysisTable()
        ' Every path that creates the ad-hoc analysis table ends here. A master form is added for
        ' it and marked as not important.
        myAdHocAnalysisTable.AddMasterForm().IsImportant = False
    End Sub

    ''' <summary>
    ''' Liefert die AdHocAnalysis-Tabelle.
    ''' </summary>
    Public ReadOnly Property AdHocAnalysisTable() As AdHocAnalysisQueryDefinitionTable
        Get
            Return myAdHocAnalysisTable
        End Get
    End Property

    ''' <summary>
    ''' Fügt eine AdHocAnalysis-Tabelle hinzu.
    ''' </summary>
    ''' <returns>Die hinzugefügte Tabelle.</returns>
    ''' <remarks>
    ''' Die UserSetting-Tabelle wird nur hinzugefügt, wenn gespeicherte Ad-hoc-Analysen vorgesehen sind.
    ''' </remarks>
    Public Function AddAdHocAnalysisTable(ByVal parentTable As Table) _
         As AdHocAnalysisQueryDefinitionTable

        ' A second call through this overload, or through the Role overloads without a package
        ' that delegate to it, throws instead of replacing the table.
        If myAdHocAnalysisTable IsNot Nothing Then
            Throw New InvalidOperationException("The AdHocAnalysisTable is already added.")
        End If

        myAdHocAnalysisTable = New AdHocAnalysisQueryDefinitionTable(parentTable, Nothing)

        ' Without a package, the table goes straight into Tables rather than into an update
        ' action.
        Me.Tables.Add(myAdHocAnalysisTable)

        CompleteAdHocAnalysisTable()

        Return myAdHocAnalysisTable
    End Function

    Public Function AddAdHocAnalysisTable() As AdHocAnalysisQueryDefinitionTable
        ' DirectCast(Nothing, Table) selects the Table overload. A bare Nothing would fit both the
        ' Table and the UpdatePackage single-parameter overloads.
        Return Me.AddAdHocAnalysisTable(DirectCast(Nothing, Table))
    End Function

    ''' <summary>
    ''' Fügt eine AdHocAnalysis-Tabelle hinzu.
    ''' </summary>
    ''' <returns>Die hinzugefügte Tabelle.</returns>
    ''' <remarks>
    ''' Die UserSetting-Tabelle wird nur hinzugefügt, wenn gespeicherte Ad-hoc-Analysen vorgesehen sind.
    ''' </remarks>
    Public Function AddAdHocAnalysisTable(ByVal parentTable As Table, ByVal selectAllQueriesRoles() As Role,
                                          ByVal modifyOwnQueriesRoles() As Role,
                                          ByVal modifyAllQueriesRoles() As Role) _
         As AdHocAnalysisQueryDefinitionTable

        ' The return value is not needed because the call sets myAdHocAnalysisTable, which then
        ' receives the three role sets.
        Me.AddAdHocAnalysisTable(parentTable)

        myAdHocAnalysisTable.SetPermissions(
            selectAllQueriesRoles, modifyOwnQueriesRoles, modifyAllQueriesRoles)

        Return myAdHocAnalysisTable
    End Function

    Public Function AddAdHocAnalysisTable(ByVal selectAllQueriesRoles() As Role,
                                          ByVal modifyOwnQueriesRoles() As Role,
                                          ByVal modifyAllQueriesRoles() As Role) _
         As AdHocAnalysisQueryDefinitionTable
        ' Casts Nothing to Table for the same overload choice as the parameterless overload.
        Return Me.AddAdHocAnalysisTable(DirectCast(Nothing, Table),
                                        selectAllQueriesRoles, modifyOwnQueriesRoles, modifyAllQueriesRoles)
    End Function

    ''' <summary>
    ''' Fügt eine AdHocAnalysis-Tabelle hinzu.
    ''' </summary>
    ''' <returns>Die hinzugefügte Tabelle.</returns>
    ''' <remarks>
    ''' Die UserSetting-Tabelle wird nur hinzugefügt, wenn gespeicherte Ad-hoc-Analysen vorgesehen sind.
    ''' </remarks>
    Public Function AddAdHocAnalysisTable(ByVal package As UpdatePackage, ByVal parentTable As Table) _
         As AdHocAnalysisQueryDefinitionTable

        ' A package is required here; callers without one use the overloads that take no package.
        If package Is Nothing Then
            Throw New ArgumentNullException("package")
        End If

        ' The package goes into the table constructor and also receives the AddTable action. The
        ' table itself is not put into Me.Tables.
        Dim newTable As New AdHocAnalysisQueryDefinitionTable(parentTable, package)

        ' AddTable receives the parent ApplicationDescription, not this database.
        package.UpdateActions.Add(
            New AddTable(Me.Parent, newTable))
        myAdHocAnalysisTable = newTable

        CompleteAdHocAnalysisTable()

        Return myAdHocAnalysisTable
    End Function

    Public Function AddAdHocAnalysisTable(ByVal package As UpdatePackage) _
        As AdHocAnalysisQueryDefinitionTable
        ' Casts Nothing to Table so the call resolves to the package-and-table overload.
        Return Me.AddAdHocAnalysisTable(package, DirectCast(Nothing, Table))
    End Function

    ''' <summary>
    ''' Fügt eine AdHocAnalysis-Tabelle hinzu.Ermöglicht auch das Setzen der Update-Permissions
    ''' </summary>
    ''' <returns>Die hinzugefügte Tabelle.</returns>
    ''' <remarks>
    ''' Die UserSetting-Tabelle wird nur hinzugefügt, wenn gespeicherte Ad-hoc-Analysen vorgesehen sind.
    ''' </remarks>
    Public Function AddAdHocAnalysisTable(ByVal package As UpdatePackage, ByVal parentTable As Table,
                                          ByVal selectAllQueriesRoles() As Role,
                                          ByVal modifyOwnQueriesRoles() As Role,
                                          ByVal modifyAllQueriesRoles() As Role) _
         As AdHocAnalysisQueryDefinitionTable

        If package Is Nothing Then
            Throw New ArgumentNullException("package")
        End If

        ' Follows the same steps as the package-and-table overload, then applies the three role
        ' sets.
        Dim newTable As New AdHocAnalysisQueryDefinitionTable(parentTable, package)

        package.UpdateActions.Add(
            New AddTable(Me.Parent, newTable))
        myAdHocAnalysisTable = newTable

        CompleteAdHocAnalysisTable()

        myAdHocAnalysisTable.SetPermissions(
            selectAllQueriesRoles, modifyOwnQueriesRoles, modifyAllQueriesRoles)

        Return myAdHocAnalysisTable
    End Function

    Public Function AddAdHocAnalysisTable(ByVal package As UpdatePackage,
                                          ByVal selectAllQueriesRoles() As Role,
                                          ByVal modifyOwnQueriesRoles() As Role,
                                          ByVal modifyAllQueriesRoles() As Role) _
         As AdHocAnalysisQueryDefinitionTable
        ' Casts Nothing to Table so the call resolves to the full five-parameter overload.
        Return Me.AddAdHocAnalysisTable(package, DirectCast(Nothing, Table),
                                        selectAllQueriesRoles, modifyOwnQueriesRoles, modifyAllQueriesRoles)
    End Function

#End Region


#Region "ProcedureInvocations"
    ''' <summary>
    ''' Die definierte ProcedureInvocationGroupTable
    ''' </summary>
    Private myProcedureInvocationGroupTable As ProcedureInvocationGroupTable

    ''' <summary>
    ''' Die definierte ProcedureInvocationTable
    ''' </summary>
    Private myProcedureInvocationTable As ProcedureInvocationTable

    ''' <summary>
    ''' Die von dieser Anwendung angebotene ExecuteProcedureInvocationGroupProcedure
    ''' </summary>
    Private myExecuteProcedureInvocationGroupProcedure As ExecuteProcedureInvocationGroupProcedure

    ''' <summary>
    ''' Liefert die definierte ProcedureInvocationGroupTable
    ''' </summary>
    Public ReadOnly Property ProcedureInvocationGroupTable() As ProcedureInvocationGroupTable
        Get
            Return myProcedureInvocationGroupTable
        End Get
    End Property

    ''' <summary>
    ''' Liefert die definierte ProcedureInvocationTable
    ''' </summary>
    Public ReadOnly Property ProcedureInvocationTable() As ProcedureInvocationTable
        Get
            Return myProcedureInvocationTable
        End Get
    End Property

    ''' <summary>
    ''' Liefert die von dieser Anwendung angebotene ExecuteProcedureInvocationGroupProcedure, 
    ''' oder Nothing, falls nicht vorhanden.
    ''' </summary>
    Public ReadOnly Property ExecuteProcedureInvocationGroupProcedure() _
        As ExecuteProcedureInvocationGroupProcedure
        Get
            Return myExecuteProcedureInvocationGroupProcedure
        End Get
    End Property

    ''' <summary>
    ''' Fügt die Tabellen zum Speichern der ProcedureInvocations dieser Datenbankanwendung hinzu
    ''' </summary>
    ''' <param name="fullControlRoles">Rollen, die jeweils volle Kontrolle über die ProcedureInvocationGroupTable erhalten</param>
    Public Sub AddProcedureInvocationTables(ByVal parentTable As Table, ByVal ParamArray fullControlRoles() As Role)

        'ProcedureRequestTable anlegen
        myProcedureInvocationGroupTable = New ProcedureInvocationGroupTable(parentTable)
        ' The group table is created and added first because the invocation table is built from
        ' it.
        Me.Tables.Add(myProcedureInvocationGroupTable)

        'ProcedureInvocationTable anlegen
        myProcedureInvocationTable = New ProcedureInvocationTable(myProcedureInvocationGroupTable)
        Me.Tables.Add(myProcedureInvocationTable)

        'ExecuteProcedureInvocationGroupProcedure anlegen
        myExecuteProcedureInvocationGroupProcedure =
            New ExecuteProcedureInvocationGroupProcedure(myProcedureInvocationGroupTable)
        ' The procedure goes straight into Procedures; Check later moves it to the end of that
        ' collection.
        Me.Procedures.Add(myExecuteProcedureInvocationGroupProcedure)

        ' fullControlRoles is a ParamArray, so a call that names no roles passes an empty array
        ' here.
        myProcedureInvocationGroupTable.SetPermissions(fullControlRoles)
    End Sub

    Public Sub AddProcedureInvocationTables(ByVal ParamArray fullControlRoles() As Role)
        ' Casts Nothing to Table so the call binds to the overload taking a parent table, rather
        ' than treating Nothing as a package or a role array.
        Me.AddProcedureInvocationTables(DirectCast(Nothing, Table), fullControlRoles)
    End Sub

    Public Sub AddProcedureInvocationTables(ByVal package As UpdatePackage, ByVal parentTable As Table,
                                            ByVal ParamArray fullControlRoles() As Role)
        'ProcedureRequestTable anlegen
        myProcedureInvocationGroupTable = New ProcedureInvocationGroupTable(parentTable)
        ' With a package, both tables become AddTable actions in it and are not put into
        ' Me.Tables. The procedure below still goes straight into Procedures.
        package.UpdateActions.Add(New AddTable(Me.Parent, myProcedureInvocationGroupTable))

        'ProcedureInvocationTable anlegen
        myProcedureInvocationTable = New ProcedureInvocationTable(myProcedureInvocationGroupTable)
        package.UpdateActions.Add(New AddTable(Me.Parent, myProcedureInvocationTable))

        'ExecuteProcedureInvocationGroupProcedure anlegen
        myExecuteProcedureInvocationGroupProcedure =
            New ExecuteProcedureInvocationGroupProcedure(myProcedureInvocationGroupTable)
        Me.Procedures.Add(myExecuteProcedureInvocationGroupProcedure)

        myProcedureInvocationGroupTable.SetPermissions(fullControlRoles)
    End Sub

    Public Sub AddProcedureInvocationTables(ByVal package As UpdatePackage,
                                            ByVal ParamArray fullControlRoles() As Role)
        ' Casts Nothing to Table so the call resolves to the package-and-table overload.
        Me.AddProcedureInvocationTables(package, DirectCast(Nothing, Table), fullControlRoles)
    End Sub
#End Region

#Region "DataChangeRequests"
    ''' <summary>
    ''' Die definierte DataChangeRequestTable
    ''' </summary>
    Private myDataChangeRequestTable As DataChangeRequestTable

    ''' <summary>
    ''' Eine Procedure zum Erfassen einer DataChangeRequest
    ''' </summary>
    Private myOpenDataChangeRequestOverviewProcedure As OpenDataChangeRequestOverviewProcedure

    ''' <summary>
    ''' Fügt die DataChangeRequestTable zu dieser Datenbank hinzu.
    ''' </summary>
    ''' <param name="package">Das UpdatePackage, das das Hinzufügen repräsentieren soll, oder Nothing, falls nicht in einem UpdatePackage.</param>
    ''' <param name="parentTable">Die für das Hinzufügen der Tabelle angegebene parent-Tabelle</param>
    ''' <param name="requestingRoles">Eine Aufzählung der Rollen, denen das Anlegen von DataChangeRequests 
    ''' in der DataChangeRequestTable gestattet ist.</param>
    ''' <param name="realizingRoles">Eine Aufzählung der Rollen, denen die Realisierung der DataChangeRequests gestattet ist.</param>
    Public Sub AddDataChangeRequestTable(ByVal package As UpdatePackage, ByVal parentTable As Table,
                                         ByVal requestingRoles As IEnumerable(Of Role),
                                         ByVal realizingRoles As IEnumerable(Of Role))

        'DataChangeRequestTable anlegen
        myDataChangeRequestTable = New DataChangeRequestTable(parentTable, package)
        ' A Nothing package adds the table directly; otherwise an AddTable action is recorded. In
        ' both cases the table constructor already received the package.
        If package Is Nothing Then
            Me.Tables.Add(myDataChangeRequestTable)
        Else
            package.UpdateActions.Add(New AddTable(Me.Parent, myDataChangeRequestTable))
        End If

        'Die zur DataChangeRequestTable gehörende Procedure anlegen
        myOpenDataChangeRequestOverviewProcedure = New OpenDataChangeRequestOverviewProcedure
        ' The overview procedure goes straight into Procedures whether or not a package was given.
        Me.Procedures.Add(myOpenDataChangeRequestOverviewProcedure)

        myDataChangeRequestTable.SetPermissions(requestingRoles, realizingRoles)

        ' Only realizingRoles get SelectFromAllTables on the overview procedure. requestingRoles
        ' receive rights only through the table's SetPermissions above.
        For Each role As Role In realizingRoles
            myOpenDataChangeRequestOverviewProcedure.Permissions.Grant(
                role, Operations.SelectFromAllTables)

        Next

        ' Once the table and procedure exist, the parent application is asked to ensure SMTP
        ' server options.
        Me.Parent.EnsureSmtpServerOptions()
    End Sub

    ''' <summary>
    ''' Liefert die definierte DataChangeRequestTable
    ''' </summary>
    Public ReadOnly Property DataChangeRequestTable() As DataChangeRequestTable
        Get
            Return myDataChangeRequestTable
        End Get
    End Property

    ''' <summary>
    ''' Liefert die OpenDataChangeRequestOverviewProcedure
    ''' </summary>
    Public ReadOnly Property OpenDataChangeRequestOverviewProcedure() _
        As OpenDataChangeRequestOverviewProcedure
        Get
            Return myOpenDataChangeRequestOverviewProcedure
        End Get
    End Property

#End Region


#Region "Reminders"
    ''' <summary>
    ''' Die ReminderTable, falls für diese Datenbank <see cref="EnableReminders"/> ausgeführt wurde
    ''' </summary>
    Private myReminderTable As ReminderTable

    ''' <summary>
    ''' Die HandleReminders-Prozedur, falls für diese Datenbank <see cref="EnableReminders"/> ausgeführt wurde.
    ''' </summary>
    Private myHandleRemindersProcedure As Procedure

    Private Sub GrantHandleReminderPermissions(ByVal roles() As Role)
        ' A Nothing role array is skipped. Each role gets SelectFromAllTables on HandleReminders,
        ' so the procedure must already exist when this runs.
        If roles IsNot Nothing Then
            For Each role As Role In roles
                Me.myHandleRemindersProcedure.Permissions.Grant(role, Operations.SelectFromAllTables)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Entfernt die <see cref="myReminderTable"/>.
    ''' </summary>
    ''' <param name="package">Das UpdatePackage, das die Removal-Services enthält.</param>
    Friend Sub RemoveReminders(ByVal package As UpdatePackage)
        If package Is Nothing Then
            Throw New ArgumentNullException("package")
        End If

        ' EnableReminders must have run first; without a reminder table there is nothing to
        ' remove.
        If myReminderTable Is Nothing Then
            Throw New InvalidOperationException("You cannot remove reminders unless they are enabled.")
        End If

        ' Removal of the table and of the procedure is recorded as actions in the package rather
        ' than carried out here.
        package.UpdateActions.Add(New RemoveTable(myReminderTable))
        package.UpdateActions.Add(New RemoveProcedure(Me.myHandleRemindersProcedure))
    End Sub

    ''' <summary>
    ''' Fügt die ReminderTable dieser Datenbank hinzu, und richtet die HandleReminders-Prozedur ein.
    ''' </summary>
    ''' <param name="readOwnRoles">Die Rollen, die ihre eigenen Wiedervorlagen lesen dürfen.</param>
    ''' <param name="readAllRoles">Die Rollen, die alle Wiedervorlagen lesen dürfen.</param>
    ''' <param name="editOwnRoles">Die Rollen, die ihre eigenen Wiedervorlagen bearbeiten dürfen.</param>
    ''' <param name="editAllRoles">Die Rollen, die alle Wiedervorlagen bearbeiten dürfen.</param>
    Friend Sub EnableReminders(package As UpdatePackage, ByVal readOwnRoles() As Role, ByVal readAllRoles() As Role,
                               ByVal editOwnRoles() As Role,
                               ByVal editAllRoles() As Role)

        ' The restriction count is read through DefaultObjects.ApplicationDescription.Database,
        ' and two or more restrictions are rejected.
        If DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions.Count > 1 Then
            Throw New InvalidOperationException(
                "Reminders are supported for zero or one ArbitraryRestriction only.")
        End If

        Dim masterTable As Table = Nothing
        ' With exactly one restriction, its table becomes the master table of the reminder table;
        ' with none, masterTable stays Nothing.
        If DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions.Count > 0 Then
            masterTable = DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions(0).Table
        End If
        myReminderTable = New ReminderTable(masterTable, "Reminder")
        myReminderTable.FriendlyName = "Wiedervorlage"
        ' A Nothing package adds the table directly; otherwise an AddTable action is recorded.
        If package Is Nothing Then
            Me.Tables.Add(myReminderTable)
        Else
            package.UpdateActions.Add(New AddTable(Me.Parent, myReminderTable))
        End If

        ' Each of the four role arrays may be Nothing and is then skipped. The procedure grants
        ' further down treat Nothing the same way.
        If readOwnRoles IsNot Nothing Then
            myReminderTable.GrandReadOwn(readOwnRoles)
        End If
        If readAllRoles IsNot Nothing Then
            myReminderTable.GrantReadAll(readAllRoles)
        End If
        If editOwnRoles IsNot Nothing Then
            myReminderTable.GrantEditOwn(editOwnRoles)
        End If
        If editAllRoles IsNot Nothing Then
            myReminderTable.GrantEditAll(editAllRoles)
        End If

        'HandleReminders-Prozedur anlegen
        myReminderTable.AddMasterForm.IsImportant = False

        ' The procedure goes straight into Procedures even when a package is given.
        myHandleRemindersProcedure = Me.Procedures.Add("HandleReminders", ProcedureUsage.ActionOnly)
        With Me.myHandleRemindersProcedure
            .FriendlyName = "Wiedervorlage bearbeiten"
            .AutoOffer = True
        End With

        ' Every role from any of the four arrays gets SelectFromAllTables on HandleReminders.
        ' These calls must come after the procedure is created, because the helper reads the
        ' procedure field.
        GrantHandleReminderPermissions(readOwnRoles)
        GrantHandleReminderPermissions(readAllRoles)
        GrantHandleReminderPermissions(editOwnRoles)
        GrantHandleReminderPermissions(editAllRoles)
    End Sub

    ''' <summary>
    ''' Liefert die ReminderTable, falls <see cref="EnableReminders"/> ausgeführt wurde.
    ''' </summary>
    Public ReadOnly Property ReminderTable() As ReminderTable
        Get
            Return myReminderTable
        End Get
    End Property

    ''' <summary>
    ''' Die HandleReminders-Procedure, falls <see cref="EnableReminders"/> ausgeführt wurde.
    ''' </summary>
    Public ReadOnly Property HandleRemindersProcedure() As Procedure
        Get
            Return myHandleRemindersProcedure
        End Get
    End Property
#End Region

#Region "ProcedureInvocationLog"
    ''' <summary>
    ''' Die ProcedureInvocationLog-Tabelle falls vorhanden, ansonsten Nothing.
    ''' </summary>
    Private myProcedureInvocationLogTable As ProcedureInvocationLogTable

    ''' <summary>
    ''' Liefert die ProcedureInvocationLog-Tabelle falls vorhanden, ansonsten Nothing.
    ''' </summary>
    Public ReadOnly Property ProcedureInvocationLogTable() As ProcedureInvocationLogTable
        Get
            Return myProcedureInvocationLogTable
        End Get
    End Property

    ''' <summary>
    ''' Der Name der ProcedureInvocationLog-Tabelle, Standard = "ProcedureInvocationLog".
    ''' </summary>
    Public Const DefaultProcedureInvocationLogTableName As String = "ProcedureInvocationLog"

    Public Sub AddProcedureInvocationLogTable(ByVal package As UpdatePackage,
                                              ByVal loggingRoles() As Role,
                                              ByVal readingRoles() As Role)
        ' Nothing, an empty array and an array containing Nothing are all rejected with
        ' ArgumentNullException.
        If loggingRoles Is Nothing OrElse loggingRoles.Length = 0 OrElse loggingRoles.Contains(Nothing) Then
            Throw New ArgumentNullException("loggingRoles")
        End If

        If readingRoles Is Nothing OrElse readingRoles.Length = 0 OrElse readingRoles.Contains(Nothing) Then
            Throw New ArgumentNullException("readingRoles")
        End If


        ' A second call throws, so the log table and its grants are set up only once per database.
        If myProcedureInvocationLogTable IsNot Nothing Then
            Throw New InvalidOperationException("The ProcedureInvocationLogTable may only be created once.")
        End If

        myProcedureInvocationLogTable = New ProcedureInvocationLogTable(DefaultProcedureInvocationLogTableName)
        ' A Nothing package adds the table directly; otherwise an AddTable action is recorded.
        If package Is Nothing Then
            Me.Tables.Add(myProcedureInvocationLogTable)
        Else
            package.UpdateActions.Add(New AddTable(Me.Parent, myProcedureInvocationLogTable))
        End If

        ' All grants below go to the permissions of a new edit view on the log table.
        With myProcedureInvocationLogTable.AddEditView().Permissions
            For Each loggingRole As Role In loggingRoles
                ' Logging roles may select, insert and update; the restrictions set inside this
                ' block narrow each of these grants.
                With .Grant(loggingRole, Operations.SelectFromAllTables Or
                                         Operations.InsertIntoFirstTable Or
                                         Operations.UpdateFirstTable)

                    ' Inserts are allowed only for rows that satisfy ContainsSystemUserExpression
                    ' over UserNameField.
                    .AdditionalInsertRestriction =
                        New ContainsSystemUserExpression(myProcedureInvocationLogTable.UserNameField)
                    ' Updates need the insert condition and a FinishTime that is still null. Once
                    ' FinishTime is set, the row can no longer be updated through this grant.
                    .AdditionalUpdateRestriction =
                        New AndExpression(.AdditionalInsertRestriction,
                                          New IsNullExpression(New FieldTerm(myProcedureInvocationLogTable.FinishTimeField)))

                    ' A logging role that is not also a reading role sees only rows matching the
                    ' same user condition. A role in both arrays also gets the reading grant
                    ' below, which has no SelectRestriction set.
                    If Not readingRoles.Contains(loggingRole) Then
                        .SelectRestriction = .AdditionalInsertRestriction
                    End If
                End With
            Next

            For Each readingRole As Role In readingRoles
                .Grant(readingRole, Operations.SelectFromAllTables)
            Next
        End With

        ' Adds a supplement view that computes the run time. DATEDIFF in milliseconds between
        ' StartTime and FinishTime, divided by 1000.0, gives seconds with a fractional part; for
        ' example, 2500 ms becomes 2.5. While FinishTime is null, DATEDIFF yields NULL. The view
        ' reads from the table's visibility view and is granted to readingRoles.
        myProcedureInvocationLogTable.SupplementFieldViews.Add(
            "Supplement" & myProcedureInvocationLogTable.Name,
            String.Format("SELECT ID, DATEDIFF(MILLISECOND, {0}, {1}) / 1000.0 AS ExecutionTimesInSeconds FROM {2}",
                          "StartTime", "FinishTime",
                          SqlScriptCreator.GetVisibilityViewName(myProcedureInvocationLogTable)), readingRoles,
            New Field() {New FloatField("ExecutionTimesInSeconds", True, 0.0, 1.0E+99) _
                With {.FriendlyName = "Ausführungsdauer/s"}})

        ' Registers a ShowSupplementalFields runtime calculator on the log table.
        myProcedureInvocationLogTable.RuntimeCalculators.Add(
            New ShowSupplementalFields(myProcedureInvocationLogTable))
    End Sub

    Public Sub AddProcedureInvocationLogTable(ByVal loggingRoles() As Role,
                                              ByVal readingRoles() As Role)
        ' Passes Nothing as the package, so the log table is added straight to Tables.
        AddProcedureInvocationLogTable(Nothing, loggingRoles, readingRoles)
    End Sub
#End Region

    ''' <summary>
    ''' Ruft die DoAutoProcess-Methode aller IAutoProcessTables auf und schluckt nur dann allfällige Exceptions, wenn catchExceptions = True ist.
    ''' </summary>
    ''' <returns>True, wenn keine Exceptions auftraten, ansonsten False.</returns>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")>
    Public Function HandleIAutoProcessTables(ByVal catchExceptions As Boolean) As Boolean
        ' Starts as True, so with no IAutoProcess tables the function returns True.
        Dim returnValue As Boolean = True

        For Each table As Table In Me.Tables
            ' Only tables that implement IAutoProcess are processed, in the order of Tables.
            If TypeOf table Is IAutoProcess Then
                Try
                    DirectCast(table, IAutoProcess).AutoProcess()
                Catch ex As Exception
                    ' Every exception is logged first, whether or not it is then swallowed.
                    Logging.Log(ex)
                    ' With catchExceptions set, the loop goes on to the remaining tables and the
                    ' result becomes False. Otherwise Throw rethrows the same exception with its
                    ' stack, and the remaining tables are not processed.
                    If catchExceptions Then
                        returnValue = False
                    Else
                        Throw
                    End If
                End Try
            End If
        Next

        Return returnValue
    End Function

End Class
