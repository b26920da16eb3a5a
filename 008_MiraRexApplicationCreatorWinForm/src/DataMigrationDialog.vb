' Runs a data migration from a source connection into the application that an ApplicationCompleter
' describes, and logs its progress table by table. Clicking OK asks a subclass for the source
' connection, locks the settings and calls DataMigrator.Migrate synchronously on the UI thread.
' Migrator events update the labels and the log, and they pump messages so that Cancel can set an
' aborted state, which is reported back through e.Abort. The shared state field decides whether
' the form may close and what the Cancel button does. Subclasses must override GetSourceConnection
' and ImportData, because the base versions throw.
Imports System.ComponentModel

Imports MiraRex.Utilities
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.WinForms.Extensions
Imports MiraRex.ApplicationCreator
Imports System.Data

Public Class DataMigrationDialog
  Inherits MiraRex.WinForms.StandardForms.VisualStyleForm

#Region "Constructor"
  Public Sub New()
    MyBase.New()
    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub
#End Region

  ''' <summary>
  ''' Each value is cast to Integer and passed to cLogger together with an action or message.
  ''' </summary>
  Private Enum ImageIndex
    Migration = 0
    Table = 1
    Info = 2
    ErrorMessage = 3
    Abort = 4
  End Enum

#Region "Windows Form Designer generated code "

#Region "Definitions"
  ''' <summary>
  ''' WithEvents lets the Handles clauses below attach to whichever DataMigrator instance is
  ''' assigned, including a new one on each OK click.
  ''' </summary>
  Private WithEvents migrator As DataMigrator
#End Region

#End Region

#Region "Attributes"
  ''' <summary>
  ''' Read and written by the OK, Cancel, Closing and DisplayStatus handlers.
  ''' </summary>
  Private state As MigrationState
  Private myApplicationCompleter As ApplicationCompleter
#End Region

#Region "Form Events"
  Private Enum MigrationState
    NotRunning
    Running
    Aborted
  End Enum

#End Region

#Region "Eventhandler"
  ''' <summary>
  ''' Closing is refused only while Running, so a close that arrives during DoEvents cannot tear
  ''' down the form mid-migration.
  ''' </summary>
  Private Sub DataMigrationDialog_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

    Select Case state
      Case MigrationState.NotRunning
        e.Cancel = False

      Case MigrationState.Running
        e.Cancel = True

      Case MigrationState.Aborted
        e.Cancel = False

    End Select

  End Sub

  Private Sub cButtonOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonOk.Click

    Dim mySourceConnection As IDbConnection = Nothing
    ' If the override returns False, nothing is changed and no migration starts.
    If Me.GetSourceConnection(mySourceConnection) Then

      'Kann bei Fehler noch abbrechen:
      Me.migrator = New DataMigrator(mySourceConnection, Me.myApplicationCompleter.ApplicationDescription, Me.myApplicationCompleter.DBFactory)
      Try
        ' Locks every settings control except the Cancel button and labels, so settings cannot
        ' change during the run.
        For Each myControl As Control In Me.cTabSettings.Controls
          If Not (myControl Is Me.cButtonCancel Or  _
                  TypeOf myControl Is Label Or _
                  TypeOf myControl Is MiraRex.WinForms.Controls.FullSelectLabel) Then
            myControl.Enabled = False
          End If
        Next myControl
        Me.cTabControl.SelectedTab = Me.cTabLog
        Me.cButtonOk.Enabled = False
        Me.cLogger.Enabled = True
        ' With DialogResult None, clicking Cancel no longer closes the dialog automatically, and
        ' cButtonCancel_Click handles it instead.
        Me.cButtonCancel.DialogResult = DialogResult.None
        Me.cButtonCancel.Text = "Abbrechen"
        Me.state = MigrationState.Running

        'Jetzt kann nicht mehr so einfach abgebrochen werden:
        Me.cLogger.ActionStarted("Migration", CInt(ImageIndex.Migration))
        ' Blocks until the migration finishes or stops after DisplayStatus returns e.Abort set.
        Me.migrator.Migrate()
        Me.cLogger.AllActionsFinished()
        ' State is still Running on success, or Aborted if the user confirmed Cancel during a
        ' DoEvents call.
        Select Case Me.state
          Case MigrationState.Running
            MessageBox.Show(Me, "Die Datenübernahme war erfolgreich.", _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
          Case MigrationState.Aborted
            MessageBox.Show(Me, "Die Datenübernahme wurde abgebrochen.", _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' After an abort, the settings are unlocked so the user can adjust them and start
            ' again.
            For Each myControl As Control In Me.cTabSettings.Controls
              myControl.Enabled = True
            Next myControl
            Me.cButtonOk.Enabled = True
        End Select
        Me.cButtonCancel.Enabled = True
        Me.cButtonCancel.Text = "Schließen"
        Me.cButtonCancel.DialogResult = DialogResult.Cancel

      Catch ex As Exception
        ' The error is logged before it is rethrown, and the Finally block still resets the state.
        Me.cLogger.LogMessage("Fehler: " & ex.ToString, CInt(ImageIndex.ErrorMessage))
        Throw

      Finally
        ' Resetting to NotRunning lets the form close and makes the Cancel button close it.
        Me.state = MigrationState.NotRunning
        Me.cLogger.AllActionsFinished()

      End Try

    End If

  End Sub

  Private Sub cButtonCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cButtonCancel.Click

    Select Case Me.state
      Case MigrationState.NotRunning
        'Neustart oder Schließen:
        Me.Close()

      Case MigrationState.Running
        'Abbrechen:
        If MessageBox.Show(Me, "Soll die Migration abgebrochen werden?", _
                           Application.ProductName, _
                           MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
          Me.state = MigrationState.Aborted
          Me.cLogger.LogMessage("Abbruch durch Benutzer", CInt(ImageIndex.Abort))
          ' Disabled so the abort cannot be requested twice, and re-enabled once Migrate returns.
          Me.cButtonCancel.Enabled = False
        End If

      Case MigrationState.Aborted
        'Schließen
        Me.Close()

    End Select

  End Sub

  Private Sub migrator_ImportData(ByVal sender As Object, ByVal e As DataMigrator.ImportDataEventArgs) Handles migrator.ImportData

    ' VB copies a ByRef property argument back after the call, so a value the override sets
    ' reaches e.IsMigrationFinished when that property is settable.
    Me.ImportData(CType(sender, DataMigrator), e.SourceConnection, e.IsMigrationFinished)

  End Sub

  Private Sub migrator_BeginTableImport(ByVal sender As Object, ByVal e As DataMigrator.BeginTableImportEventArgs) Handles migrator.BeginTableImport

    Me.cLogger.ActionStarted("Importiere " & e.DestinationTableName, CInt(ImageIndex.Table))

  End Sub

  Private Sub migrator_DisplayStatus(ByVal sender As Object, ByVal e As DataMigrator.DisplayStatusEventArgs) Handles migrator.DisplayStatus

    Me.cLabelDestinationTableName.Text = e.DestinationTableName
    Me.cLabelRowCount.Text = e.RowCount.ToString("N0")
    ' Processes pending clicks, which includes a Cancel that may set the state to Aborted before
    ' it is checked below.
    Application.DoEvents()
    e.Abort = (Me.state = MigrationState.Aborted)

  End Sub

  Private Sub migrator_EndImportTable(ByVal sender As Object, ByVal e As DataMigrator.EndImportTableEventArgs) Handles migrator.EndImportTable

    ' For example, 1200 rows with 0 skipped logs "1.200 Datensätze" under a German culture, and
    ' with 3 skipped it adds ", 3 übersprungen".
    If e.SkippedRows = 0 Then
      Me.cLogger.LogMessage(String.Format("{0:N0} Datensätze", e.RowCount), CInt(ImageIndex.Info))
    Else
      Me.cLogger.LogMessage(String.Format("{0:N0} Datensätze, {1:N0} übersprungen", e.RowCount, e.SkippedRows), CInt(ImageIndex.Info))
    End If
    Me.cLogger.ActionFinished()

  End Sub
#End Region

#Region "Overridables"
  Protected Overridable Function GetSourceConnection(ByRef sourceConnection As IDbConnection) As Boolean
    Throw New NotImplementedException("GetSourceConnection muss überschrieben werden.")
  End Function

  Protected Overridable Sub ImportData(ByVal migrator As DataMigrator, ByVal sourceConnection As IDbConnection, ByRef isMigrationFinished As Boolean)
    Throw New NotImplementedException("ImportData muss überschrieben werden.")
  End Sub
#End Region

#Region "ApplicationCompleter"
  ''' <summary>
  ''' The completer supplies the application description and DB factory that the OK handler passes
  ''' to the DataMigrator.
  ''' </summary>
  Public Sub New(ByVal applicationCompleter As ApplicationCompleter)
    MyBase.New()
    If applicationCompleter Is Nothing Then Throw New ArgumentNullException("applicationCompleter")
    Me.myApplicationCompleter = applicationCompleter

    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub
#End Region

End Class
