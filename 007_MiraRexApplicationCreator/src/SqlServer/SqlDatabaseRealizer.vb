' Runs one database update on SQL Server: it executes the roles script, then gathers the table,
' update-package and support-object scripts into one list and runs them in a single transaction.
' Describer and VersionAccessor must be set before PerformUpdate is called, and the connection
' string is read anew on each call. Progress is reported through the Progress event before, after
' and at the end of the script steps, and a handler can stop the run through AbortRequested. A
' SqlException ends in a logged error and a False result, and any other exception reaches the
' caller.
#Region "Imports"

Imports System.Data.SqlClient
Imports MiraRex.ApplicationCreator.SqlServer

#End Region

Namespace SqlServer

    ''' <summary>
    ''' Ein <see cref="IDatabaseRealizer"/> für Microsoft SQL Server Datenbanken.
    ''' </summary>
    Public NotInheritable Class SqlDatabaseRealizer
        Implements IDatabaseRealizer

#Region "Private Members"

        ''' <summary>
        ''' Never Nothing after construction; it supplies the connection string for each
        ''' PerformUpdate.
        ''' </summary>
        Private myConnectionStringGetter As IConnectionStringGetter

#End Region 'Private Members

#Region "Constructor"

        Public Sub New(ByVal connectionStringGetter As IConnectionStringGetter)
            If connectionStringGetter Is Nothing Then
                Throw New ArgumentNullException("connectionStringGetter")
            End If
            myConnectionStringGetter = connectionStringGetter
        End Sub

#End Region 'Constructor

        ''' <summary>
        ''' Must be set, with a non-null ApplicationDescription, before PerformUpdate; all scripts
        ''' are generated from that description.
        ''' </summary>
        Public Property Describer As IApplicationDescriber Implements IDatabaseRealizer.Describer

        ''' <summary>
        ''' Der <see cref="DatabaseVersionAccessor"/> der angibt, welche Update-Pakete noch nicht auf die Datenbank
        ''' aufgebracht wurden.
        ''' </summary>
        Public Property VersionAccessor As DatabaseVersionAccessor Implements IDatabaseRealizer.VersionAccessor

        ''' <summary>
        ''' When True, the support-objects script is appended even if VersionAccessor does not ask
        ''' for it.
        ''' </summary>
        Public Property ForceRecreateSupportObjects As Boolean Implements IDatabaseRealizer.ForceRecreateSupportObjects

#Region "Progress event"

        Public Event Progress As EventHandler(Of IVersionUpdateActor.ProgressEventArgs) _
           Implements IVersionUpdateActor.Progress

        ''' <summary>
        ''' Handlers run synchronously on the updating thread, so an AbortRequested set in a handler
        ''' is seen as soon as this returns.
        ''' </summary>
        Protected Sub OnProgress(ByVal e As IVersionUpdateActor.ProgressEventArgs)
            If e Is Nothing Then
                Throw New ArgumentNullException("e")
            End If

            RaiseEvent Progress(Me, e)
        End Sub

        ''' <summary>
        ''' Lets code holding only the IVersionUpdateActor interface raise the event through the
        ''' same null check.
        ''' </summary>
        Private Sub IVersionUpdateActor_OnProgress(ByVal e As IVersionUpdateActor.ProgressEventArgs) _
                Implements IVersionUpdateActor.OnProgress
            Me.OnProgress(e)
        End Sub

#End Region 'Progress event

        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")> _
        Public Function PerformUpdate() As Boolean Implements IDatabaseRealizer.PerformUpdate

            Dim Scripts As New List(Of String)
            Dim CurrentCommandTimeout As Int32
            Dim SuccesfulUpdate As Boolean = False
            If Describer Is Nothing Then
                Throw New ArgumentNullException("description")
            End If
            If Describer.ApplicationDescription Is Nothing Then
                Throw New ArgumentException("describer.ApplicationDescription must not be empty.", "describer")
            End If

#Region "Ausführen"

            Dim CurrentSqlCommand As String
            Dim Tran As SqlTransaction
            Dim Cmd As SqlCommand
            Dim Script As SqlScriptCreator
            Dim TotalActionCount As Int32
            Dim CurrentStep As Int32
            Try
                Using Conn As New SqlConnection(myConnectionStringGetter.ConnectionString)
                    Conn.Open()

                    Cmd = Conn.CreateCommand()
                    Cmd.CommandType = CommandType.Text
                    Script = New SqlScriptCreator
                    Cmd.CommandText = Script.GetRolesScript(Describer.ApplicationDescription)
                    ' Runs before the transaction begins and with the default timeout, so a later
                    ' rollback does not undo the roles.
                    Cmd.ExecuteNonQuery()

                    Tran = Conn.BeginTransaction()

                    Try
                        Cmd.Transaction = Tran
                        Cmd.CommandTimeout = 14400
                        If VersionAccessor.TablesMustBeCreated Then
                            ' Each line-break-plus-GO is turned into a NUL character and the text
                            ' is split on NUL. For example, "A" + newline + "GO" + newline + "B"
                            ' becomes "A" and newline + "B", so every batch is sent as its own
                            ' command.
                            Scripts.AddRange(Script.GetTablesScript( _
                                   Describer.ApplicationDescription).Replace(vbNewLine + "GO", vbNullChar).Split(New Char(0) {}))
                        End If
                        For Each UpdatePackage As UpdatePackage In VersionAccessor.UpdatesToApply
                            For Each UpdateAction As UpdateActionBase In UpdatePackage.UpdateActions
                                ' An action is collected if its package still has to be applied,
                                ' or if the action is marked to run on a fresh installation.
                                If UpdatePackage.MustBeAppliedToDatabase OrElse UpdateAction.ExecuteOnFreshInstallation Then
                                    CurrentSqlCommand = UpdateAction.SqlServerUpdateStatement
                                    If Not String.IsNullOrEmpty(CurrentSqlCommand) Then
                                        Scripts.AddRange(CurrentSqlCommand.Replace(vbNewLine + "GO", vbNullChar).Split(New Char(0) {}))
                                    End If
                                    If UpdateAction.CommandTimeoutSeconds > CurrentCommandTimeout Then
                                        CurrentCommandTimeout = UpdateAction.CommandTimeoutSeconds
                                    End If
                                End If
                            Next
                            ' Cleared once the package's actions are collected, before any script
                            ' has run.
                            UpdatePackage.MustBeAppliedToDatabase = False
                        Next
                        ' Runs before the support-objects script is generated; an exception from
                        ' it reaches the inner Catch and rolls back.
                        Describer.ApplicationDescription.Check()
                        If ForceRecreateSupportObjects Or VersionAccessor.SupportObjectsMustBeCreated Then
                            Scripts.AddRange(Script.GetSupportObjectsScript(Describer.ApplicationDescription _
                                    ).Replace(vbNewLine + "GO", vbNullChar).Split(New Char(0) {}))
                        End If

                        ' The extra step stands for the version write and commit. For example, 5
                        ' batches give a total of 6 steps.
                        TotalActionCount = Scripts.Count + 1

                        Dim ProgressArgs As New IVersionUpdateActor.ProgressEventArgs("Die Datenbank wird aktualisiert...", TotalActionCount, 0)
                        OnProgress(ProgressArgs)

                        If Not ProgressArgs.AbortRequested Then
                            'Datenbank aktualisieren
                            CurrentStep = 0
                            SuccesfulUpdate = True
                            For Each CurrentSqlCommand In Scripts
                                ' Empty pieces, such as one after a trailing GO, are skipped but
                                ' still count as a step.
                                If CurrentSqlCommand.Length > 0 Then
                                    Cmd.CommandText = CurrentSqlCommand
                                    If Cmd.CommandTimeout < CurrentCommandTimeout Then
                                        Cmd.CommandTimeout = CurrentCommandTimeout
                                    End If
                                    Cmd.ExecuteNonQuery()
                                End If
                                CurrentStep += 1
                                ProgressArgs = New IVersionUpdateActor.ProgressEventArgs( _
                                        String.Empty, TotalActionCount, CurrentStep)
                                OnProgress(ProgressArgs)
                                If ProgressArgs.AbortRequested Then
                                    SuccesfulUpdate = False
                                    Exit For
                                End If
                            Next

                            If SuccesfulUpdate Then
                                ' Written inside the same transaction, so the stored version and
                                ' the schema changes commit or roll back together.
                                VersionAccessor.SetCurrentDatabaseVersion(Tran)

                                Tran.Commit()

                                OnProgress(New IVersionUpdateActor.ProgressEventArgs( _
                                        "Die Aktualisierung war erfolgreich.", TotalActionCount, TotalActionCount))
                            End If
                        End If
                        If Not SuccesfulUpdate Then
                            Tran.Rollback()
                            OnProgress(New IVersionUpdateActor.ProgressEventArgs( _
                                   "Die Aktualisierung wurde abgebrochen.", TotalActionCount, CurrentStep))
                        End If

                    Catch ex As Exception
                        SuccesfulUpdate = False
                        Tran.Rollback()
                        OnProgress(New IVersionUpdateActor.ProgressEventArgs( _
                               "Es ist ein Fehler aufgetreten.", 0, 0))
                        ' Rethrown after the rollback; a SqlException is logged by the outer
                        ' Catch, and any other exception propagates to the caller.
                        Throw
                    End Try
                End Using

            Catch sqlEx As SqlException
                Utilities.Logging.Log(New DatabaseRealizationException _
                            (String.Format("Bei der Realisierung der Datenbankstruktur für " + _
                             "{0} ist ein Fehler aufgetreten.", Describer.ApplicationDescription.Database.Name), sqlEx))
            End Try
#End Region 'Ausführen

            ' Also False when a SqlException occurred during Open or the roles script, before the
            ' transaction began.
            Return SuccesfulUpdate
        End Function

    End Class

End Namespace
