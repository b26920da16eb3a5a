' Builds a running desktop application from an application description. A constructed instance
' validates the description, registers control and wizard factories and, if it is the first one,
' becomes the process-wide default that fills DefaultObjects. InitializeApplication then shows a
' splash screen, adds standard hints, table actions and special procedure actions, and optionally
' writes documentation. It checks the database version and, driven by command-line switches such
' as /YES, /QUIT, /FORCEDB and /FORCEREPORTS, updates the database and publishes reports before it
' completes the menu and task pane. Afterwards the instance opens or reuses MDI editor forms,
' shows reports, overviews and wizards, and runs procedures whose parameter values
' ValidateProcedure has checked and completed. Notifications set Environment.ExitCode so that
' unattended runs report their outcome.
#Region "Imports directives"
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports MiraRex.ApplicationCreator
Imports System.Web
Imports Microsoft.Reporting.WinForms
Imports System.Text
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.TaskPane
Imports MiraRex.ApplicationCreator.TaskPane.TaskItems
Imports MiraRex.Utilities
Imports MiraRex.ApplicationCreator.WinForms.DocumentFilling
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.WinForms.StandardForms
Imports MiraRex.Utilities.Collections
Imports MiraRex.ApplicationCreator.WinForms.TableAxis
#End Region

''' <summary>
''' Dient dazu, auf der Grundlage einer Anwendungsbeschreibung ein
''' Anwendungsstartformular mit Menü, Aufgabenfeld und Toolbar vollständig
''' zu erzeugen.
''' </summary>
''' <remarks>
''' Diese Klasse wird normalerweise aus dem Hauptmodul einer Administrationsanwendung heraus
''' aufgerufen und mit einer Anwendungsbeschreibungsinstanz sowie mit einem Anwendungsstartformular
''' initialisiert.
''' </remarks>
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")> _
Public Class ApplicationCompleter
	''' <summary>
	''' Names of the two user options that SetRequiredProperties registers; the same strings are the
	''' keys that GetFormScalingFactor and GetAskBeforeQuitOption read, so both sides must change
	''' together.
	''' </summary>
	Private Const FormScalingPercentOptionName As String = "FormScalingPercent"
	Private Const AskBeforeApplicationQuitOptionName As String = "AskBeforeApplicationQuit"
       ''' <summary>
       ''' Set only in the constructors, either to a fresh collection with the standard creators or
       ''' to the caller's collection; CreateControlUsingDefaultCreators reads it from the default
       ''' instance.
       ''' </summary>
       Public ReadOnly Property ControlCreators As ControlCreatorCollection

       ''' <summary>
       ''' Always a new collection with the standard factories registered, whichever constructor
       ''' runs.
       ''' </summary>
       Public ReadOnly Property WizardStepControlFactories As WizardStepControlFactoryCollection

       ''' <summary>
       ''' Collaborators stored by SetRequiredProperties after their null checks; the read-only
       ''' properties further down return them.
       ''' </summary>
       Private myDescriber As IApplicationDescriber
	Private myDBFactory As IDBFactory
	Private myRoleMemberShipChecker As RoleMembershipCheckerBase
	Private myMainForm As ApplicationMainForm
	Private myUpdateProgressDialog As VersionUpdateProgressDialog
	Private myTaskPaneControlFactory As TaskPaneControlFactory
	''' <summary>
	''' Created lazily by AddUpgradeIsOkMessage; it stays Nothing when no update step succeeded, and
	''' DisplayUpgradeIsOkMessages treats that like an empty list.
	''' </summary>
	Private myUpdateIsOkMessages As List(Of String)
	''' <summary>
	''' The first completer constructed in the process; later instances never replace it, and it
	''' stays set until ResetDefaultApplicationCompleter clears it.
	''' </summary>
	Private Shared myDefaultApplicationCompleter As ApplicationCompleter
	''' <summary>
	''' Legt fest, ob der Default für die einzelnen Steuerelement-Kreatoren
	''' von diesem ApplicationCompleter festgelegt werden soll.
	''' </summary>
	Private Sub FillDefaultApplicationCompleter()
		' Only the first instance wires itself into DefaultObjects and creates the task pane
		' control factory. A second instance built while a default exists keeps
		' myTaskPaneControlFactory at Nothing unless a caller assigns one through the
		' TaskPaneControlFactory property.
		If myDefaultApplicationCompleter Is Nothing Then
			myDefaultApplicationCompleter = Me
			DefaultObjects.ApplicationDescription = myDescriber.ApplicationDescription
			DefaultObjects.DBFactory = myDBFactory
			DefaultObjects.RoleMembershipChecker = myRoleMemberShipChecker
			myTaskPaneControlFactory = New TaskPaneControlFactory
               myTaskPaneControlFactory.RegisterStandardTaskPaneControlCreators(Me)
           End If
       End Sub

       ''' <summary>
       ''' All four required collaborators are checked before anything is changed, so a failed check
       ''' leaves this instance and the description untouched. The description is then marked ready
       ''' and checked, and only after that are the two user options added.
       ''' </summary>
       Private Sub SetRequiredProperties(ByVal describer As IApplicationDescriber, ByVal dbFactory As IDBFactory, ByVal roleMembershipChecker As RoleMembershipCheckerBase, ByVal mainForm As ApplicationMainForm, ByVal addDBPersistenceHandler As Boolean)
           If describer Is Nothing Then Throw New ArgumentNullException("description")
           If dbFactory Is Nothing Then Throw New ArgumentNullException("dbFactory")
           If roleMembershipChecker Is Nothing Then Throw New ArgumentNullException("roleMembershipChecker")
           If mainForm Is Nothing Then Throw New ArgumentNullException("mainForm")
           describer.ApplicationDescription.IsReady = True
           describer.ApplicationDescription.Check()
           ' Percentage option read by GetFormScalingFactor; for example, a stored 150 yields a
           ' factor of 1.5. The grouping hint places it with the other program settings.
           describer.ApplicationDescription.UserOptions.Add(New FieldTypes.IntegerField(FormScalingPercentOptionName, False, 50, 500, 100) With _
            {.FriendlyName = "Skalierung der Ansicht in Prozent (nach Neustart)"}). _
            Hints.Add(New HintTypes.FieldGroupingHint("Programmeinstellungen"))
           ' Boolean option whose friendly name embeds the application name;
           ' GetAskBeforeQuitOption reads it with False as the fallback.
           describer.ApplicationDescription.UserOptions.Add(New FieldTypes.BooleanField(AskBeforeApplicationQuitOptionName) With _
               {.FriendlyName = "Beim Beenden von " & describer.ApplicationDescription.Name & " nachfragen"})
           myDescriber = describer
		myDBFactory = dbFactory
		myRoleMemberShipChecker = roleMembershipChecker
		myMainForm = mainForm
		' The window title is the application name, followed by a space and the installation name
		' only when one is set. Name Sales with installation Test gives "Sales Test"; with an
		' empty installation name the title is just "Sales". DisplaySplashScreen later copies this
		' title.
		myMainForm.Text = myDescriber.ApplicationDescription.Name & _
				  LogicFunctions.IIf(Of String)(myDescriber.ApplicationDescription.InstallationName.Length = 0, _
				  String.Empty, " " & myDescriber.ApplicationDescription.InstallationName)

		' Back-reference so the main form can reach this completer; it is set before
		' InitializeApplication does any form or menu work.
		myMainForm.ApplicationCompleter = Me
		' Default arbitraty restrictions and hints
		With myDescriber.ApplicationDescription.Database
			' Layout defaults for the built-in ad-hoc analysis table: an icon, a side-by-side
			' editor and a ten-line remarks field. All of this is skipped when the description has
			' no such table.
			If Not .AdHocAnalysisTable Is Nothing Then
				With .AdHocAnalysisTable
					.Hints.Add(New WinForms.Hints.TableIconHint(My.Resources.AdHocQueryIcon))
					.MasterForm.Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
					.RemarksField.Hints.Add(New WinForms.Hints.StringFieldLayoutHint(10, True, False, True))
				End With
			End If
		End With
		' When requested, configuration values are persisted through the database of this
		' description instead of through the ConfigurationManager's previous default handler.
		If addDBPersistenceHandler Then
               Configuration.ConfigurationManager.DefaultPersistenceHandler = New DBConfigurationPersistenceHandler(describer.ApplicationDescription, dbFactory)
           End If
           ' The /RESETSCALING switch restores 100 percent and saves at once. A scaling value that
           ' makes the UI unusable can therefore be undone from the command line before any form
           ' is scaled.
           If IsCommandLineOptionGiven("/RESETSCALING") Then
			With describer.ApplicationDescription.UserOptions
                   .Value(FormScalingPercentOptionName).Value = 100
                   .Save()
               End With
           End If
       End Sub

	''' <summary>
	''' Creates a realizer from the database factory, gives it the describer and the version
	''' accessor that diagnosed the state, and runs it inside the progress dialog. The Boolean from
	''' the dialog is the success flag that CheckDatabase and ForcedRebuildOk branch on; only the
	''' /FORCEDB path passes True for forced recreation.
	''' </summary>
	Private Function RealizeDatabase(ByVal owner As IWin32Window, ByVal versionAccessor As DatabaseVersionAccessor, ByVal forceRecreateSecondaryObjects As Boolean) As Boolean
		Dim realizer As IDatabaseRealizer = myDBFactory.CreateDatabaseRealizer
		realizer.Describer = myDescriber
		realizer.VersionAccessor = versionAccessor
		realizer.ForceRecreateSupportObjects = forceRecreateSecondaryObjects
		Return VersionUpdateProgressDialog.ShowDialogAndPerformAction(owner, myDescriber.ApplicationDescription.Name, realizer)
	End Function

	Private Sub Limit(ByRef size As Integer, ByVal maximum As Integer)
		If size > maximum Then size = maximum
	End Sub

	Private Sub RePosition(ByRef location As Integer, ByVal size As Integer, ByVal maximum As Integer)
		If location + size > maximum Then
			If size > maximum Then
				location = 0
			Else
				location = maximum - size
			End If
		End If
	End Sub

	''' <summary>
	''' Opens an editor as an MDI child of the main form. The window is trimmed to the available
	''' space both before it is shown and again after RestoreAppearance, because the restored saved
	''' appearance may not fit. Each call also subscribes to AvailableCommandsChanged, so the main
	''' form requeries its commands whenever the editor's commands change.
	''' </summary>
	Private Sub ShowForm(ByVal f As MasterFormEditor)
		f.MdiParent = myMainForm
		PersistentAppearanceForm.TrimWindowToAvailableSpace(f)
		f.Show()
		f.RestoreAppearance(True)
		PersistentAppearanceForm.TrimWindowToAvailableSpace(f)
		AddHandler f.AvailableCommandsChanged, AddressOf AvailableCommandsChangedEventHandler
	End Sub

	''' <summary>
	''' Looks for a visible MasterFormEditor child of the given master form. For tables expecting
	''' many rows the editor must also contain the key, so different records can live in different
	''' editors. For other tables any editor of that master form matches and the key is ignored,
	''' which is why callers pass Guid.Empty there.
	''' </summary>
	Private Function FormByKey(ByVal masterForm As MasterForm, ByVal primaryKey As Guid) As MasterFormEditor
		For Each f As Form In myMainForm.MdiChildren
			If f.Visible AndAlso TypeOf f Is MasterFormEditor Then
				Dim editor As MasterFormEditor = DirectCast(f, MasterFormEditor)
				If editor.MasterForm Is masterForm AndAlso _
				 (Not masterForm.Table.ManyRowsExpected OrElse editor.ContainsPrimaryKey(primaryKey)) Then
					Return editor
				End If
			End If
		Next
		' no form found - return null
		Return Nothing
	End Function

	''' <summary>
	''' Brings a matching open editor to the front: it restores the editor from minimized, activates
	''' it and optionally adds a new row. Returns Nothing when no editor matches, and callers take
	''' that as the signal to create a new one.
	''' </summary>
	Private Function GetExistingForm(ByVal masterForm As MasterForm, ByVal primaryKey As Guid, ByVal addNewRow As Boolean) As MasterFormEditor
		Dim f As MasterFormEditor = FormByKey(masterForm, primaryKey)
		If Not f Is Nothing Then
			If f.WindowState = FormWindowState.Minimized Then f.WindowState = FormWindowState.Normal
			f.Activate()
               If addNewRow Then f.AddNewRow()
           End If
		Return f
	End Function

	''' <summary>
	''' Compares each argument, including the executable path at position 0, with the option. Case
	''' is ignored, but the whole text must match: /quit matches /QUIT, while /QUIT:1 does not.
	''' </summary>
	Private Function IsCommandLineOptionGiven(ByVal opt As String) As Boolean
		Dim commandLineArgs() As String = Environment.GetCommandLineArgs
		For Each arg As String In commandLineArgs
			If arg.ToLower = opt.ToLower Then Return True
		Next
		Return False
	End Function

	Private Function IsYesOptionGiven() As Boolean
		Return IsCommandLineOptionGiven("/YES")
	End Function

	Private Function IsQuitOptionGiven() As Boolean
		Return IsCommandLineOptionGiven("/QUIT")
	End Function

	Private Sub DocumentApplication()
		' The folder is the argument directly after /DOCUMENTATIONFOLDER, matched ignoring case.
		' If the switch is absent or is the last argument, fileName stays Nothing and is passed on
		' as Nothing.
		Dim fileName As String = Nothing
		Dim nextStringIsFileName As Boolean

		Dim commandLineArgs() As String = Environment.GetCommandLineArgs
		For Each arg As String In commandLineArgs
			If arg.ToUpper = "/DOCUMENTATIONFOLDER" Then
				nextStringIsFileName = True
			ElseIf nextStringIsFileName Then
				fileName = arg
				Exit For
			End If
		Next

           ' Die Dokumentationsgeneratoren laufen meist verhältnismäßig
           ' langsam. Dokumentations- und Benutzeranleitungsgenerierung werden
           ' daher parallel ausgeführt, um schneller fertig zu werden.
           Parallel.Invoke(
               Sub()
                   ' Only the first of the four documentation switches found in this order is
                   ' honoured. The MT variants pass True, and the NOLAUNCH variants only save.
                   ' When none is given, this branch does nothing.
                   If IsCommandLineOptionGiven("/DOCUMENT") Then
                       myDescriber.ApplicationDescription.SaveAndLaunchDocumentation(False, fileName)
                   ElseIf IsCommandLineOptionGiven("/DOCUMENTMT") Then
                       myDescriber.ApplicationDescription.SaveAndLaunchDocumentation(True, fileName)
                   ElseIf IsCommandLineOptionGiven("/DOCUMENTNOLAUNCH") Then
                       myDescriber.ApplicationDescription.SaveDocumentation(False, fileName)
                   ElseIf IsCommandLineOptionGiven("/DOCUMENTMTNOLAUNCH") Then
                       myDescriber.ApplicationDescription.SaveDocumentation(True, fileName)
                   End If
               End Sub,
               Sub()
                   ' Runs beside the documentation branch. Parallel.Invoke returns only after both
                   ' branches have finished, so InitializeApplication reaches the database check
                   ' only after that.
                   If IsCommandLineOptionGiven("/CREATEUSERMANUAL") Then
                       myDescriber.ApplicationDescription.SaveHtmlUserManual(fileName)
                   End If
               End Sub)
       End Sub

       ''' <summary>
       ''' With /YES every question counts as approved without a dialog, and if /QUIT is also given
       ''' the question is echoed to the console. Otherwise only OK in the OK/Cancel box approves;
       ''' Cancel, or closing the box, returns False.
       ''' </summary>
       Private Function GetUserApproval(ByVal owner As IWin32Window, ByVal text As String) As Boolean
           If IsYesOptionGiven() Then
               If IsQuitOptionGiven() Then Console.WriteLine("Forced answer YES to question: " & text)
               Return True
           Else
               Return MessageBox.Show(owner, text, Application.ProductName, _
                MessageBoxButtons.OKCancel, MessageBoxIcon.Question) = _
                DialogResult.OK
           End If
       End Function

       ''' <summary>
       ''' Values written to Environment.ExitCode, so a script that runs the application with /QUIT
       ''' can tell the outcomes apart.
       ''' </summary>
       Public Enum ExitCode
           OK = 0
           GeneralError = 1
           DatabaseNotReachable = 2
           UserDeniedDatabaseUpdate = 3
           DatabaseUpdateFailed = 4
           DatabaseIsNewerThanApplication = 5
           ReportPublishingFailed = 6
       End Enum

       ''' <summary>
       ''' Zeigt einen Hinweis an und setzt den Exit-Code. Mit dem Kommandozeilenparameter /QUIT
       ''' wird der Hinweis stattdessen auf der Konsole ausgegeben.
       ''' </summary>
       Private Sub DisplayNotification(ByVal owner As IWin32Window, ByVal text As String, ByVal code As ExitCode)
           ' With /QUIT only the console receives the text, so no dialog blocks an unattended run.
           ' Otherwise a code of 0 (OK) uses the information icon and any other code the error
           ' icon. DoEvents then processes pending window messages before the caller continues.
           If IsQuitOptionGiven() Then
               Console.WriteLine(text)
               Environment.ExitCode = code
           Else
               Dim icon As MessageBoxIcon
               If code = 0 Then
                   icon = MessageBoxIcon.Information
               Else
                   icon = MessageBoxIcon.Error
               End If
               MessageBox.Show(owner, text, Application.ProductName, _
                MessageBoxButtons.OK, icon)
               Environment.ExitCode = code
               Application.DoEvents()
           End If
       End Sub

       ''' <summary>
       ''' Collects success messages during the update steps instead of showing each one at once;
       ''' DisplayUpgradeIsOkMessages shows them later, all together.
       ''' </summary>
       Private Sub AddUpgradeIsOkMessage(ByVal message As String)
		If myUpdateIsOkMessages Is Nothing Then
			myUpdateIsOkMessages = New List(Of String)
		End If
		myUpdateIsOkMessages.Add(message)
	End Sub

	''' <summary>
	''' Shows all collected messages as one notification joined by line breaks, with ExitCode.OK, so
	''' a successful update also sets the exit code to 0. With no messages there is no notification
	''' and the exit code is not changed.
	''' </summary>
	Private Sub DisplayUpgradeIsOkMessages(ByVal owner As IWin32Window)
		If Not myUpdateIsOkMessages Is Nothing AndAlso myUpdateIsOkMessages.Count > 0 Then
			DisplayNotification(owner, String.Join(Environment.NewLine, myUpdateIsOkMessages.ToArray), ExitCode.OK)
		End If
	End Sub

	''' <summary>
	''' NotDemanded covers both a missing /FORCEDB switch and a declined question; only Failed makes
	''' CheckDatabase return False.
	''' </summary>
	Private Enum ForcedRebuildStatus
		NotDemanded
		Successful
		Failed
	End Enum

	''' <summary>
	''' Requires both /FORCEDB and approval; because AndAlso short-circuits, the question is asked
	''' only when the switch is present. Success queues a message, and failure is reported with
	''' DatabaseUpdateFailed.
	''' </summary>
	Private Function ForcedRebuildOk(ByVal versionAccessor As DatabaseVersionAccessor, ByVal owner As IWin32Window) As ForcedRebuildStatus
		If IsCommandLineOptionGiven("/FORCEDB") AndAlso _
		 GetUserApproval(owner, _
				"Sie haben angefordert, dass Datenbankobjekte neu angelegt werden." & _
				ControlChars.NewLine & _
				ControlChars.NewLine & _
				 "Stellen Sie sicher, dass Sie mit ausreichenden Berechtigungen hierfür" & _
				 " angemeldet sind und eine aktuelle Datensicherung vorhanden ist. Ihre Daten selbst" & _
				 " werden nicht verändert oder gelöscht, sondern es wird davon ausgegangen, dass die" & _
				 " Tabellen bereits erzeugt sind." & _
				 ControlChars.NewLine & ControlChars.NewLine & _
				 "Sollen die Datenbankobjekte außer Tabellen jetzt neu erzeugt werden?") Then
			If RealizeDatabase(owner, versionAccessor, True) Then
				AddUpgradeIsOkMessage("Die Datenbankobjekte wurden erfolgreich neu erzeugt.")
				Return ForcedRebuildStatus.Successful
			Else
				DisplayNotification(owner, _
					"Bei der Datenbankaktualisierung ist ein Fehler aufgetreten. Die Anwendung wird beendet.", ExitCode.DatabaseUpdateFailed)
				Return ForcedRebuildStatus.Failed
			End If
		Else
			' Processes pending window messages on the path where nothing is rebuilt, before
			' CheckDatabase goes on to report publishing.
			Application.DoEvents()
			Return ForcedRebuildStatus.NotDemanded
		End If
	End Function

	''' <summary>
	''' On a development machine, recognised by the assembly lying below a fixed local source path
	''' and by a fixed user domain, the search walks up from the assembly folder looking for a
	''' Reports subfolder. It publishes from the first such folder found, and gives up at a folder
	''' named Source or at the drive root. Everywhere else, and when the search fails, the
	''' parameterless FileReportPublisher is used.
	''' </summary>
	Private Function CreateReportPublisher() As MiraRex.ApplicationCreator.Reporting.ReportPublisherBase
           Dim currentDirectory As New System.IO.DirectoryInfo(IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location))
           ' Für lokale Entwicklungssysteme
           If currentDirectory.FullName.StartsWith("C:\TFS\", StringComparison.Ordinal) AndAlso _
            System.Environment.GetEnvironmentVariable("USERDOMAIN") = "EXAMPLE-DEV" Then
               Do
                   Dim reportDirs() As System.IO.DirectoryInfo = currentDirectory.GetDirectories("Reports")
                   If reportDirs.Length > 0 Then
                       Return New Reporting.FileReportPublisher(reportDirs(0).FullName)
                   ElseIf currentDirectory.Name = "Source" Then
                       Exit Do
                   Else
                       currentDirectory = currentDirectory.Parent
                       If currentDirectory Is Nothing Then Exit Do
                   End If
               Loop
           End If
           Return New Reporting.FileReportPublisher
       End Function

       ''' <summary>
       ''' Publishing happens when CheckDatabase suggests it after a database update, or when
       ''' /FORCEREPORTS is given. A publisher with no reports counts as success without a dialog. A
       ''' failed upload returns False without its own notification, which leaves the preset exit
       ''' code in place.
       ''' </summary>
       Private Function PublishReportsOk(ByVal owner As IWin32Window, ByVal forceReportsSuggested As Boolean) As Boolean
           If forceReportsSuggested OrElse IsCommandLineOptionGiven("/FORCEREPORTS") Then
               Dim publisher As Reporting.ReportPublisherBase = CreateReportPublisher()
               If publisher.ReportCount > 0 Then
                   If VersionUpdateProgressDialog.ShowDialogAndPerformAction(owner, myDescriber.ApplicationDescription.Name & " Berichte werden aktualisiert", _
                    publisher) Then
                       AddUpgradeIsOkMessage("Die Berichte wurden erfolgreich hochgeladen.")
                   Else
                       Return False
                   End If
               End If
           End If
           Return True
       End Function

       ''' <summary>
       ''' Turns a find dialog result into an editor. For found keys, a new editor showing all found
       ''' keys opens unless an editor already holds the first key. A new-row request adds a row to
       ''' an open editor if there is one, and otherwise creates an editor in add mode. Returns
       ''' Nothing whenever an existing editor was reused or the result is of any other type.
       ''' </summary>
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Private Function HandleFindResult(ByVal masterForm As MasterForm, ByVal result As FindResult) As MasterFormEditor
           If result.ResultType = FindResult.FindResultType.KeyFound Then
               If GetExistingForm(masterForm, result.FoundPrimaryKey, False) Is Nothing Then
                   Return ShowDatabaseForm(masterForm, result.GetAllFoundPrimaryKeys)
               End If
           ElseIf result.ResultType = FindResult.FindResultType.NewRowRequested Then
               If GetExistingForm(masterForm, Guid.Empty, True) Is Nothing Then
                   ' The wait cursor is shown while the editor is built; Finally restores the
                   ' default cursor even when creation throws.
                   myMainForm.Cursor = Cursors.WaitCursor
                   Dim result2 As MasterFormEditor
                   Try
                       result2 = MasterFormEditor.GetCachedOrCreateNew(masterForm, Me, True)
                       ShowForm(result2)
                   Finally
                       myMainForm.Cursor = Cursors.Default
                   End Try
                   Return result2
               End If
           End If
           Return Nothing
       End Function

       ''' <summary>
       ''' Validiert die Werte für eine Prozedur und liefert ein Boolean,
       ''' das anzeigt, ob die Prozedur ohne Dialog ausgeführt werden kann.
       ''' </summary>
       ''' <param name="parameterValues">Die Parameterwerte. Das Array kann kürzer sein
       ''' als die Anzahl der Parameter der Prozedur. In diesem Fall wird der Default-Wert
       ''' der Parameter nicht überprüft, und es wird von DBNull.Value ausgegangen.</param>
       Private Function ValidateProcedure(ByVal procedure As Procedure, ByVal strict As Boolean, ByVal alwaysAllowDBNull As Boolean, ByVal ParamArray parameterValues() As Object) As Boolean
           ' An array longer than the parameter list is rejected. In strict mode every parameter
           ' bound to an arbitrary restriction needs a restriction value up front. If
           ' DemandArbitraryRestrictionValues returns False, nothing else is done and the method
           ' returns False.
           If procedure Is Nothing Then Throw New ArgumentNullException("procedure")
           If parameterValues.Length > procedure.Parameters.Count Then Throw New ArgumentException("You cannot pass more parameter values than the procedure has parameters.")
           If strict Then
               For Each parameter As ProcedureParameter In procedure.Parameters
                   Dim arbitraryRestriction As ArbitraryRestriction = parameter.GetArbitraryRestriction()
                   If Not arbitraryRestriction Is Nothing AndAlso Not arbitraryRestriction.HasValue Then _
                       Throw New ArgumentException("The parameter for the arbitrary restriction must have a value.")
               Next
           End If
           If procedure.DemandArbitraryRestrictionValues(True) Then
               For i As Integer = 0 To procedure.Parameters.Count - 1
                   Dim parameter As ProcedureParameter = procedure.Parameters(i)
                   ' Only input and input-output parameters are processed. A missing or Nothing
                   ' value becomes DBNull, and a DBNull restriction input takes the restriction's
                   ' value. A non-nullable parameter that is still DBNull gets the template's
                   ' default, if it has one.
                   If parameter.Direction = ParameterDirection.Input Or parameter.Direction = ParameterDirection.InputOutput Then
                       Dim value As Object
                       If i < parameterValues.Length Then
                           value = parameterValues(i)
                           If value Is Nothing Then value = DBNull.Value
                       Else
                           value = DBNull.Value
                       End If
                       If Convert.IsDBNull(value) AndAlso parameter.IsArbitraryRestrictionInputParameter Then
                           value = parameter.GetArbitraryRestriction().Value
                       End If
                       If Convert.IsDBNull(value) AndAlso Not parameter.Template.IsNullable Then
                           Dim defaultable As DefaultableField = _
                               TryCast(parameter.Template, DefaultableField)
                           If Not defaultable Is Nothing Then
                               If defaultable.HasDefault Then value = defaultable.UntypedDefaultValue
                           End If
                       End If
                       ' In strict mode every parameter is validated; otherwise only the supplied
                       ' ones are. With alwaysAllowDBNull, a DBNull value is never checked.
                       ' Example: three parameters and the values {5}, not strict: 5 is checked
                       ' and written back, while the other two are completed but neither checked
                       ' nor stored, because the array has only one slot.
                       If strict OrElse (i < parameterValues.Length) Then
                           If Not alwaysAllowDBNull OrElse Not Convert.IsDBNull(value) Then
                               Dim errorMessage As String = procedure.Parameters(i).Template.GetValueErrorMessage(value)
                               If errorMessage.Length > 0 Then
                                   Throw New ArgumentException(errorMessage)
                               End If
                           End If
                       End If
                       ' Writing into the caller's array lets the dialog or executor that receives
                       ' the same array see the completed values.
                       If i < parameterValues.Length Then
                           parameterValues(i) = value
                       End If
                   End If
               Next
               Return True
           Else
               Return False
           End If
       End Function

       ''' <summary>
       ''' Renders a server-side report straight into a file. Parameter descriptions are filled
       ''' first, DBNull parameters are left out of the parameter list, and the report path is the
       ''' folder plus the report name. The format string goes to the render call unchanged, and
       ''' FileMode.Create overwrites an existing target file.
       ''' </summary>
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Private Sub ExportReport(ByVal procedure As Procedure, ByVal parameterValues() As Object, ByVal targetFileName As String, ByVal format As String)
           procedure.FillReportParameterDescription(parameterValues)
           Using viewer As New ReportViewer
               Dim reportParams As New List(Of ReportParameter)
               For i As Integer = 0 To procedure.Parameters.Count - 1
                   Dim param As ProcedureParameter = procedure.Parameters(i)
                   If Not Convert.IsDBNull(parameterValues(i)) Then
                       reportParams.Add(New ReportParameter(param.Name, _
                                                       param.Template.FormatValueForSqlServerReportingServicesUrlParameter( _
                                                       parameterValues(i))))
                   End If
               Next
               viewer.ServerReport.ReportServerUrl = DefaultObjects.ApplicationDescription.GetReportingServicesWebServiceUri
               viewer.ServerReport.ReportPath = DefaultObjects.ApplicationDescription.ReportingServicesFolder & procedure.ReportName
               viewer.ServerReport.SetParameters(reportParams)
               Dim mimeType As String = String.Empty
               Dim extension As String = String.Empty

               Using fs As New IO.FileStream(targetFileName, FileMode.Create)
                   viewer.ServerReport.Render(format, Nothing, Nothing, fs, mimeType, extension)
               End Using
           End Using
       End Sub

       ''' <summary>
       ''' Converts the percentage to a factor, with 100 percent as the fallback: 125 gives 1.25 and
       ''' 75 gives 0.75.
       ''' </summary>
       Private Function GetFormScalingFactor() As Single
		Return myDescriber.ApplicationDescription.UserOptions.GetValue(Of Integer)(FormScalingPercentOptionName, 100) / 100.0F
       End Function

       ''' <summary>
       ''' Reads the quit-confirmation option with False as the fallback.
       ''' </summary>
       Public Function GetAskBeforeQuitOption() As Boolean
           Return myDescriber.ApplicationDescription.UserOptions.GetValue(Of Boolean)(AskBeforeApplicationQuitOptionName, False)
       End Function

       ''' <summary>
       ''' Used by both constructors before they rethrow: the exception is logged and shown with the
       ''' assembly name as the caption, whether or not /QUIT is given.
       ''' </summary>
       Private Sub YieldInitializationError(ByVal ex As Exception)
		Logging.Log(ex)
		MessageBox.Show("Beim Initialisieren der Anwendung ist ein Fehler" & _
		 " aufgetreten. Die Anwendung wird beendet" & _
		 " (" & ex.Message & ").", My.Application.Info.AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
	End Sub

       ''' <summary>
       ''' Completes the optional invocation group table. It sets a four-line comments field and
       ''' creates the master form on demand, marked not important. It uses side-by-side layouts for
       ''' the master form and for the invocation table added as its detail form, and adds an
       ''' execute table action. EnsurePermissions runs before the group procedure gets the special
       ''' action that opens the execution wizard with Guid.Empty.
       ''' </summary>
       Private Sub CheckProcedureInvocationGroupTable()
           With ApplicationDescription.Database
               If Not .ProcedureInvocationGroupTable Is Nothing Then
                   With .ProcedureInvocationGroupTable
                       .CommentsField.Hints.Add(New StringFieldLayoutHint(4, True, False))
                       If .MasterForm Is Nothing Then .AddMasterForm.IsImportant = False

                       With .MasterForm
                           .Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
                           .DetailForms.Add(ApplicationDescription.Database.ProcedureInvocationTable). _
                               Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
                       End With
                       .TableActions.Add(New WinForms.TableActions.ExecuteProcedureInvocationGroupTableAction)
                   End With
                   With .ExecuteProcedureInvocationGroupProcedure
                       .EnsurePermissions()
                       .SpecialAction = New SpecialProcedureActions.InvokeWizardSpecialProcedureAction(True, _
                        Function() New ExecuteProcedureInvocationGroupWizard(Guid.Empty))
                   End With
               End If
           End With
	End Sub

	Private Sub CheckDataChangeRequestTable()
		' Adds an icon, text layouts and a side-by-side editor to the change request table. The
		' execute action is added only when the current user may execute requests at the time
		' InitializeApplication runs. The overview procedure gets its special action and is moved
		' to the last place in the procedure list.
		With ApplicationDescription.Database
			If Not .DataChangeRequestTable Is Nothing Then
				With .DataChangeRequestTable
					.Hints.Add(New WinForms.Hints.TableIconHint(My.Resources.DataChangeRequestIcon))
					.ReasonForStatusField.Hints.Add(New WinForms.Hints.StringFieldLayoutHint(3, True, False))
					.RequestInfoField.Hints.Add(New WinForms.Hints.StringFieldLayoutHint(8, True, False))
					.RemarksOrReasonField.Hints.Add(New WinForms.Hints.StringFieldLayoutHint(3, True, False))
                       If .MasterForm Is Nothing Then .AddMasterForm.IsImportant = False
                       .MasterForm.Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
                       If .CurrentUserMayExecuteChangeRequests Then .TableActions.Add(New DataChangeRequests.ExecuteDataChangeRequestTableAction)
                   End With
                   .OpenDataChangeRequestOverviewProcedure.SpecialAction = New DataChangeRequests.OpenDataChangeRequestOverviewFormSpecialAction
                   .Procedures.MoveTo(.Procedures.IndexOf(.OpenDataChangeRequestOverviewProcedure), .Procedures.Count - 1)
			End If
		End With
	End Sub

       ''' <summary>
       ''' Follows the same pattern for reminders: layout hints, a special action showing the
       ''' reminder overview, the handling procedure moved to the end of the list, and an
       ''' add-reminder action attached to all tables.
       ''' </summary>
       Private Sub CheckReminderTable()
		With ApplicationDescription.Database
			If Not .ReminderTable Is Nothing Then
                   .ReminderTable.Hints.Add(New WinForms.Hints.TableIconHint(My.Resources.Reminder))
                   .ReminderTable.RemarksField.Hints.Add(New WinForms.Hints.StringFieldLayoutHint(5, True, False))
                   .ReminderTable.MasterForm.Hints.Add(New TableEditorHint(TableEditorLayoutType.SideBySide))
				With .HandleRemindersProcedure
                       .SpecialAction = New SpecialProcedureActions.ShowDataOverviewSpecialProcedureAction( _
                        Function() New ReminderDataOverview, True)
                   End With
                   .Procedures.MoveTo(.Procedures.IndexOf(.HandleRemindersProcedure), .Procedures.Count - 1)
                   TableActions.AddReminderTableAction.CreateAndAttachToAllTables()
               End If
           End With
	End Sub

	''' <summary>
	''' Copies the icon and title from the main form, which SetRequiredProperties has already
	''' titled. DoEvents lets the splash screen paint before the long initialization steps occupy
	''' the UI thread.
	''' </summary>
	Private Sub DisplaySplashScreen(ByVal splash As MiraRex.WinForms.StandardForms.SplashScreen)
		splash.ProductImage = myMainForm.Icon.ToBitmap
		splash.Text = myMainForm.Text
		splash.Icon = myMainForm.Icon
		splash.Show()
		Application.DoEvents()
	End Sub

	''' <summary>
	''' Returns True on only two paths. The first is an older database updated after approval, with
	''' reports published. The second is a current database where a forced rebuild did not fail and
	''' report publishing succeeded. Inaccessible or newer databases and refused or failed updates
	''' leave the Select without Return, so after the notification with the matching exit code the
	''' function yields its default, False.
	''' </summary>
	Private Function CheckDatabase(ByVal dialogParent As IWin32Window) As Boolean
		Dim versionAccessor As New DatabaseVersionAccessor(myDescriber.ApplicationDescription, myDBFactory)
		Select Case versionAccessor.DatabaseState
			Case DatabaseVersionAccessor.DatabaseVersionState.DatabaseNotAccessible
				DisplayNotification(dialogParent, "Die Datenbank ist nicht erreichbar " & _
				   "oder existiert nicht, oder Sie haben keinen Zugriff darauf. Die Anwendung kann nicht gestartet werden.", ExitCode.DatabaseNotReachable)
			Case DatabaseVersionAccessor.DatabaseVersionState.DatabaseIsOlderThanApplication
				If GetUserApproval(dialogParent, "Die Datenbank muss aktualisiert werden." & _
				 ControlChars.NewLine & _
				 ControlChars.NewLine & _
				 "Bitte stellen Sie sicher, dass Sie mit ausreichenden Berechtigungen hierfür" & _
				 " angemeldet sind und eine aktuelle Datensicherung vorhanden ist.") Then
					' Aktualisierung
					If RealizeDatabase(dialogParent, versionAccessor, False) Then
                           AddUpgradeIsOkMessage("Die Datenbankaktualisierung war erfolgreich.")
                           Return PublishReportsOk(dialogParent, True)
                       Else
                           DisplayNotification(dialogParent, "Bei der Datenbankaktualisierung ist ein Fehler aufgetreten. Die Anwendung wird beendet.", ExitCode.DatabaseUpdateFailed)
                       End If
                   Else
                       DisplayNotification(dialogParent, "Ohne Aktualisierung der Datenbank kann die Anwendung nicht gestartet werden.", ExitCode.UserDeniedDatabaseUpdate)
                   End If
               Case DatabaseVersionAccessor.DatabaseVersionState.DatabaseIsOK
                   Return (ForcedRebuildOk(versionAccessor, dialogParent) <> ForcedRebuildStatus.Failed) AndAlso _
                    PublishReportsOk(dialogParent, False)
               Case DatabaseVersionAccessor.DatabaseVersionState.DatabaseIsNewerThanApplication
                   DisplayNotification(dialogParent, "Die Datenbank liegt in einer neueren Version als diese Anwendung vor. Bitte aktualisieren Sie zunächst die Anwendung.", ExitCode.DatabaseIsNewerThanApplication)
           End Select
       End Function

       ''' <summary>
       ''' Skipped when the main form has no menu strip. Shortcut generation runs after CompleteMenu
       ''' so that it covers the added items.
       ''' </summary>
       Private Sub FillMainMenu()
           If Not myMainForm.MainMenuStrip Is Nothing Then
               myMainForm.CompleteMenu()
               MiraRex.WinForms.StandardForms.ShortcutGenerator.StartFindingShortcuts(myMainForm.MainMenuStrip)
           End If
       End Sub

       ''' <summary>
       ''' Fills the task pane from the description only when it has no items yet, so items set up
       ''' beforehand are kept.
       ''' </summary>
       Private Sub InitializeTaskPane()
           If ApplicationDescription.TaskPaneItems.Count = 0 Then _
            ApplicationDescription.TaskPaneItems.Fill(ApplicationDescription)
       End Sub

       ''' <summary>
       ''' Gives the parameters field a ten-line layout when the description has an invocation log
       ''' table.
       ''' </summary>
       Private Sub SetProcedureInvocationLogHints()
           Dim logTable As TableTypes.ProcedureInvocationLogTable = myDescriber.ApplicationDescription.Database.ProcedureInvocationLogTable
           If Not logTable Is Nothing Then
               logTable.ParametersField.Hints.Add(New StringFieldLayoutHint(10, True, False, False))
           End If
       End Sub

       ''' <summary>
       ''' Adds standard actions to each non-system table. Each visible query definition field gets
       ''' two ad-hoc query actions. A table with a master form and at least one reference field
       ''' gets an open-in-separate-form action, and a change-log link table puts a change log
       ''' action on the table whose rows it records. Every such table also gets the
       ''' document-filling wizard.
       ''' </summary>
       Private Sub SupplementTableActions()
           For Each currentTable As Table In ApplicationDescription.Database.Tables
               If Not currentTable.IsSystemTable Then

                   ' Zu ad-hoc-analysierenden Feldern Standardbefehle hinzufügen
                   For Each queryField As FieldTypes.AdHocAnalysisQueryDefinitionField In _
                    currentTable.Fields.OfType(Of FieldTypes.AdHocAnalysisQueryDefinitionField)()
                       If queryField.UserInterface <> Field.UserInterfaceOption.Hidden Then
                           currentTable.TableActions.Add(New WinForms.TableActions.ExecuteAdHocAnalysisQueryDefinitionAction(queryField))
                           currentTable.TableActions.Add(New WinForms.TableActions.LiveLinkAdHocAnalysisQueryDefinitionAction(queryField))
                       End If
                   Next

                   If Not currentTable.MasterForm Is Nothing AndAlso _
                    currentTable.Fields.FindFirst(Of FieldTypes.ReferenceField)() IsNot Nothing Then
                       currentTable.TableActions.Add(New WinForms.TableActions.OpenRowInSeparateFormTableAction(currentTable))
                   End If

                   Dim rowChangeLogTable As TableTypes.RowChangeLogLinkTable = TryCast(currentTable, TableTypes.RowChangeLogLinkTable)
                   If Not rowChangeLogTable Is Nothing Then
                       ' The action goes to the master table of the logged row field, not to the
                       ' link table being iterated.
                       rowChangeLogTable.ChangeLoggedRowField.MasterTable.TableActions.Add(New WinForms.TableActions.ShowRowChangeLogAction(rowChangeLogTable))
                   End If

                   ' The wizard factory takes the table and the invoking primary key from the
                   ' action arguments, so one action definition serves every row.
                   currentTable.TableActions.Add(New TableActions.InvokeWizardTableAction("FillDocumentUsingThisRow", TableActionOptions.AllowedOnAnyAvailableRowOnAnyForm,
                       Function(args) New FillDocumentUsingThisRowWizard(args.Table, args.InvokingPrimaryKey)) With {
                           .FriendlyName = "Dokument mit diesem Datensatz ausfüllen", _
                           .Description = "Dieser Befehl füllt ein Dokument mit Platzhaltern aus allen Feldern dieses und seiner übergeordneten Datensätze aus."})
               End If
           Next
	End Sub

       ''' <summary>
       ''' Attached in ShowForm for each editor shown; any change makes the main form requery its
       ''' commands.
       ''' </summary>
       Private Sub AvailableCommandsChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs)
           myMainForm.RequeryAvailableCommands()
       End Sub

	''' <summary>
	''' The order matters. SetRequiredProperties validates and stores the collaborators first, the
	''' collections follow, and FillDefaultApplicationCompleter runs last, when both collections
	''' exist. Any exception is logged and shown by YieldInitializationError and then rethrown, so
	''' the caller still sees the failure.
	''' </summary>
	Public Sub New(ByVal describer As IApplicationDescriber, ByVal dbFactory As IDBFactory, ByVal roleMembershipChecker As RoleMembershipCheckerBase, ByVal mainForm As ApplicationMainForm, ByVal addDBPersistenceHandler As Boolean)
           Try
               SetRequiredProperties(describer, dbFactory, roleMembershipChecker, mainForm, addDBPersistenceHandler)
               _ControlCreators = New ControlCreatorCollection
               ControlCreators.RegisterStandardControlCreators()
               _WizardStepControlFactories = New WizardStepControlFactoryCollection
               WizardStepControlFactories.RegisterStandardFactories()
               FillDefaultApplicationCompleter()
           Catch ex As Exception
               YieldInitializationError(ex)
               Throw
           End Try
       End Sub

       ''' <summary>
       ''' Neue Methode mit Steuerelementkreator-Sammlung (z.B. als Erweiterung der Initialisierung)
       ''' </summary>
       ''' <param name="describer"></param>
       ''' <param name="dbFactory"></param>
       ''' <param name="roleMembershipChecker"></param>
       ''' <param name="mainForm"></param>
       Public Sub New(ByVal describer As IApplicationDescriber, ByVal dbFactory As IDBFactory, ByVal roleMembershipChecker As RoleMembershipCheckerBase, ByVal mainForm As ApplicationMainForm, ByVal addDBPersistenceHandler As Boolean, ByVal controlCreators As ControlCreatorCollection)
           ' Same sequence, but the caller's control creator collection is used as given, without
           ' registering standard creators. Nothing is rejected only after SetRequiredProperties
           ' has already run.
           Try
               SetRequiredProperties(describer, dbFactory, roleMembershipChecker, mainForm, addDBPersistenceHandler)
               If controlCreators Is Nothing Then Throw New ArgumentNullException("controlCreators")
               _ControlCreators = controlCreators
               _WizardStepControlFactories = New WizardStepControlFactoryCollection
               WizardStepControlFactories.RegisterStandardFactories()
               FillDefaultApplicationCompleter()
           Catch ex As Exception
               YieldInitializationError(ex)
               Throw
           End Try
       End Sub

       ''' <summary>
       ''' Runs the startup sequence; True means the main form may be shown. Hints and actions are
       ''' added before the database check, while the menu, auto-process tables and task pane follow
       ''' only a successful check. /QUIT turns a successful check into False, so command-line runs
       ''' stop after updating, publishing or documenting. Any exception is logged, shown unless
       ''' /QUIT is given, and turned into False.
       ''' </summary>
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")> _
       Public Function InitializeApplication() As Boolean
           Try
               Using splash As New MiraRex.WinForms.StandardForms.SplashScreen
                   ' Preset to GeneralError (1), so every path that ends without an explicit code
                   ' reports a failure. DisplayNotification overwrites it with the code it reports.
                   Environment.ExitCode = 1
                   DisplaySplashScreen(splash)
                   CheckProcedureInvocationGroupTable()
                   CheckDataChangeRequestTable()
                   CheckReminderTable()
                   SupplementTableActions()
                   DocumentApplication()
                   ' The splash screen owns every dialog of the database check.
                   InitializeApplication = CheckDatabase(splash)
                   If InitializeApplication Then
                       DisplayUpgradeIsOkMessages(splash)
                       If IsQuitOptionGiven() Then
                           InitializeApplication = False
                       Else
                           ' The scaling factor is set before the menu and the editors are
                           ' created, so the forms built afterwards use the stored option.
                           VisualStyleForm.FormScalingFactor = GetFormScalingFactor()
                           FillMainMenu()
                           myDescriber.ApplicationDescription.Database.HandleIAutoProcessTables(False)
                           InitializeTaskPane()
                           SetProcedureInvocationLogHints()
                       End If
                   End If
                   ' Document fillers are registered whether or not the check succeeded, just
                   ' before the splash screen closes.
                   RegisterStandardDocumentFillers()
                   splash.CloseSplashScreen()
               End Using
           Catch ex As Exception
               Try
                   Logging.Log(ex)
               Finally
                   If Not IsQuitOptionGiven() Then
                       MessageBox.Show(ex.Message, Application.ProductName, _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                   End If
               End Try
               Return False
           End Try
	End Function

	Public ReadOnly Property DBFactory() As IDBFactory
		Get
			Return myDBFactory
		End Get
	End Property

	Public ReadOnly Property RoleMembershipChecker() As RoleMembershipCheckerBase
		Get
			Return myRoleMemberShipChecker
		End Get
	End Property

	Public ReadOnly Property ApplicationDescription() As ApplicationDescription
		Get
			Return myDescriber.ApplicationDescription
		End Get
       End Property

       ''' <summary>
       ''' One notifier per completer instance, created together with it.
       ''' </summary>
       Public ReadOnly Property DataChangeNotifier As DataChangeNotifier = New DataChangeNotifier

       ''' <summary>
       ''' Single-key convenience overload; the array overload treats Guid.Empty as "no specific
       ''' row" for tables without many rows.
       ''' </summary>
       Public Function ShowDatabaseForm(ByVal masterForm As MasterForm, ByVal primaryKey As Guid) As MasterFormEditor
           Return ShowDatabaseForm(masterForm, New Guid() {primaryKey})
       End Function

       ''' <summary>
       ''' Opens the editor in add mode and presets the new row. Every pair must be non-Nothing and
       ''' belong to the form's table, and this is checked before anything opens. Nothing as the
       ''' collection means no presets. Values are assigned by field name to the editor's current
       ''' row, which is the row just added whether the editor was reused or newly created.
       ''' </summary>
       Public Function ShowDatabaseForm(ByVal masterForm As MasterForm, ByVal newRowValues As IEnumerable(Of FieldValuePair)) As MasterFormEditor
           If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
           If Not newRowValues Is Nothing AndAlso newRowValues.Contains(Nothing) Then Throw New ArgumentException("newRowValues must not contain empty elements.", "newRowValues")
           If newRowValues Is Nothing Then newRowValues = Enumerable.Empty(Of FieldValuePair)()
           Dim wrongField As Field = (From pair As FieldValuePair In newRowValues Where pair.Field.Parent IsNot masterForm.Table Select pair.Field).FirstOrDefault()
           If wrongField IsNot Nothing Then Throw New ArgumentException("Field " & wrongField.ToString & " does not belong to table " & masterForm.Table.Name & ".")
           Dim result As MasterFormEditor = ShowDatabaseForm(masterForm, True)
           If result IsNot Nothing Then
               Dim tableEditor As IPositionedTableEditor = result.PositionedMasterFormEditor
               If Not tableEditor Is Nothing Then
                   Dim row As DataRow = tableEditor.CurrentRow
                   If row IsNot Nothing Then
                       For Each fieldValue As FieldValuePair In newRowValues
                           row(fieldValue.Field.Name) = fieldValue.Value
                       Next
                   End If
               End If
           End If
           Return result
       End Function

       ''' <summary>
       ''' For tables expecting many rows, an editor holding the first key is reused and told to
       ''' display all keys; otherwise a cached or new editor is built for the first key. Other
       ''' tables have a single editor per master form, and a non-empty first key makes it display
       ''' the given rows. Returns Nothing when the restriction values are not supplied.
       ''' </summary>
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Public Function ShowDatabaseForm(ByVal masterForm As MasterForm, ByVal primaryKeys() As Guid) As MasterFormEditor
           Dim result As MasterFormEditor = Nothing
           If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
           If masterForm.DemandArbitraryRestrictionValues(True) Then
               If masterForm.Table.ManyRowsExpected Then
                   If GetExistingForm(masterForm, primaryKeys(0), False) Is Nothing Then
                       myMainForm.Cursor = Cursors.WaitCursor
                       Try
                           result = MasterFormEditor.GetCachedOrCreateNew(masterForm, Me, primaryKeys(0))
                           ShowForm(result)
                           result.DisplayRows(primaryKeys, False)
                       Finally
                           myMainForm.Cursor = Cursors.Default
                       End Try
                   Else
                       ' GetExistingForm has already activated this editor and its result was
                       ' discarded, so FormByKey fetches the same editor again.
                       result = FormByKey(masterForm, primaryKeys(0))
                       result.DisplayRows(primaryKeys, True)
                   End If
               Else
                   If GetExistingForm(masterForm, Guid.Empty, False) Is Nothing Then
                       myMainForm.Cursor = Cursors.WaitCursor
                       Try
                           result = MasterFormEditor.GetCachedOrCreateNew(masterForm, Me, False)
                           ShowForm(result)
                       Finally
                           myMainForm.Cursor = Cursors.Default
                       End Try
                   Else
                       result = FormByKey(masterForm, Guid.Empty)
                   End If
                   If Not primaryKeys(0).Equals(Guid.Empty) Then result.DisplayRows(primaryKeys, True)
               End If
           End If
           Return result
       End Function

       ''' <summary>
       ''' Opens an editor only when no matching one is open; an open editor is just activated by
       ''' GetExistingForm, and Nothing is returned instead of it.
       ''' </summary>
       Public Function ShowDatabaseForm(ByVal masterForm As MasterForm) As MasterFormEditor
           If masterForm.DemandArbitraryRestrictionValues(True) AndAlso GetExistingForm(masterForm, Guid.Empty, False) Is Nothing Then
               Return ShowDatabaseForm(masterForm, False)
           Else
               Return Nothing
           End If
       End Function

       ''' <summary>
       ''' Adding a row, or a table without many rows, reuses or builds an editor directly.
       ''' Otherwise the find dialog over the view's first table decides which rows to open, and
       ''' HandleFindResult opens them.
       ''' </summary>
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Public Function ShowDatabaseForm(ByVal masterForm As MasterForm, ByVal addNewRow As Boolean) As MasterFormEditor
           Dim result As MasterFormEditor = Nothing
           If masterForm Is Nothing Then Throw New ArgumentNullException("masterForm")
           If masterForm.DemandArbitraryRestrictionValues(True) Then
               If addNewRow OrElse Not masterForm.Table.ManyRowsExpected Then
                   result = GetExistingForm(masterForm, Guid.Empty, addNewRow)
                   If result Is Nothing Then
                       myMainForm.Cursor = Cursors.WaitCursor
                       Try
                           result = MasterFormEditor.GetCachedOrCreateNew(masterForm, Me, addNewRow)
                           ShowForm(result)
                       Finally
                           myMainForm.Cursor = Cursors.Default
                       End Try
                   End If
               Else
                   result = HandleFindResult(masterForm, FindDialog.FindAllPrimaryKeys(Me, masterForm.View.FirstViewTable.Table, True))
               End If
           End If
           Return result
       End Function

       ''' <summary>
       ''' Shows the preview either in an MDI child window or in the external browser, as chosen by
       ''' the description's execution method; any other method does nothing. Unlike
       ''' ValidateProcedure, this requires exactly one value per parameter.
       ''' </summary>
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Public Sub ShowReportPreview(ByVal procedure As Procedure, ByVal ParamArray parameterValues() As Object)
           If procedure Is Nothing Then Throw New ArgumentNullException("proc")
           If procedure.Usage <> ProcedureUsage.Report Then Throw New ArgumentException("proc must be of usage Report.", "procedure")
           If parameterValues.Length <> procedure.Parameters.Count Then Throw New ArgumentException("parameterValues must contain as many elements as the procedure has parameters.")
           procedure.FillReportParameterDescription(parameterValues)
           Select Case DefaultObjects.ApplicationDescription.ReportingServicesExecutionMethod
               Case ApplicationDescription.ReportExecutionMethod.MdiChild
                   Dim report As New ReportPreviewWindow
                   report.MdiParent = MainForm
                   report.DisplayReport(procedure, parameterValues)
                   report.Show()
               Case ApplicationDescription.ReportExecutionMethod.WebBrowser
                   ' The URL is the service address, "?", the encoded folder and report name, and
                   ' the render command with parameter prompts hidden. Then "&name=value" is added
                   ' for each parameter that is neither Nothing nor DBNull. With parameters A=1
                   ' and B=DBNull, only "&A=" plus A's formatted value is appended.
                   Dim uriString As New StringBuilder
                   uriString.Append(DefaultObjects.ApplicationDescription.GetReportingServicesWebServiceUri.ToString)
                   uriString.Append("?"c)
                   uriString.Append(HttpUtility.UrlEncode(DefaultObjects.ApplicationDescription.ReportingServicesFolder))
                   uriString.Append(HttpUtility.UrlEncode(procedure.ReportName))
                   uriString.Append("&rs:Command=Render&rc:Parameters=False")
                   Dim parameterValue As Object
                   For i As Integer = 0 To procedure.Parameters.Count - 1
                       parameterValue = parameterValues(i)
                       If Not parameterValue Is Nothing AndAlso Not Convert.IsDBNull(parameterValue) Then
                           Dim parameter As ProcedureParameter = procedure.Parameters(i)
                           uriString.Append("&"c)
                           uriString.Append(HttpUtility.UrlEncode(parameter.Name))
                           uriString.Append("="c)
                           uriString.Append(HttpUtility.UrlEncode(parameter.Template.FormatValueForSqlServerReportingServicesUrlParameter(parameterValue)))
                       End If
                   Next
                   System.Diagnostics.Process.Start(uriString.ToString)
           End Select
       End Sub

	''' <summary>
	''' Shared because the editor cache is held by MasterFormEditor, not by a completer instance.
	''' </summary>
	Public Shared Sub ClearFormCache()
		MasterFormEditor.ClearMasterFormEditorCache()
	End Sub

	''' <summary>
	''' After validation, a procedure with a special action but no parameters, description or
	''' interactive warning runs at once without a dialog. Every other case shows the procedure
	''' dialog modally over the main form, prefilled with the validated values. Nothing happens when
	''' ValidateProcedure returns False.
	''' </summary>
	Private Sub InvokeProcedureInternal(ByVal procedure As Procedure, ByVal alwaysAllowDBNull As Boolean, ByVal ParamArray parameterValues() As Object)
		If ValidateProcedure(procedure, False, alwaysAllowDBNull, parameterValues) Then
               If procedure.Parameters.Count = 0 AndAlso Not procedure.SpecialAction Is Nothing AndAlso procedure.Description.Length = 0 AndAlso procedure.InteractiveWarning.Length = 0 Then
                   Dim args As New SpecialProcedureWinFormsArguments(procedure, MainForm)
                   procedure.SpecialAction.Execute(args)
               Else
                   Using dialog As New ProcedureDialog(procedure, False, parameterValues)
                       dialog.ShowDialog(Me.MainForm)
                   End Using
               End If
           End If
       End Sub

       ''' <summary>
       ''' Non-strict invocation in which DBNull values are checked like any other value.
       ''' </summary>
       Public Sub InvokeProcedure(ByVal procedure As Procedure, ByVal ParamArray parameterValues() As Object)
           InvokeProcedureInternal(procedure, False, parameterValues)
       End Sub

       ''' <summary>
       ''' Same as InvokeProcedure, but DBNull values are never passed to the template check.
       ''' </summary>
       Public Sub InvokeProcedureWithDBNullAllowed(ByVal procedure As Procedure, ByVal ParamArray parameterValues() As Object)
           InvokeProcedureInternal(procedure, True, parameterValues)
       End Sub

       ''' <summary>
       ''' Shows the dialog only to collect arguments; DBNull presets are accepted, and Nothing is
       ''' returned when validation returns False.
       ''' </summary>
       Public Function QueryProcedureParameters(ByVal procedure As Procedure, ByVal ParamArray presetParameterValues() As Object) As Object()
           If ValidateProcedure(procedure, False, True, presetParameterValues) Then
               Return ProcedureDialog.QueryProcedureArguments(procedure, Me.MainForm, presetParameterValues)
           Else
               Return Nothing
           End If
       End Function

       ''' <summary>
       ''' Looks the procedure up by name in the database description and delegates to the overload
       ''' above.
       ''' </summary>
       Public Function QueryProcedureParameters(ByVal procedureName As String, ByVal ParamArray presetParameterValues() As Object) As Object()
           Return QueryProcedureParameters(ApplicationDescription.Database.Procedures(procedureName), presetParameterValues)
       End Function

       ''' <summary>
       ''' The copy count is checked first, even for procedures that are not reports. After strict
       ''' validation exactly one path runs: a special action, a report in the chosen output form,
       ''' or a data procedure that exports rows or just executes. The reference data cache is
       ''' flushed after any executed path. When validation returns False, the result only says
       ''' whether the dialog should close.
       ''' </summary>
       <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
       Public Function ExecuteProcedureNonInteractively(ByVal procedure As Procedure, ByVal reportOption As ReportExecutionOption, ByVal numberOfPrintCopies As Int16, ByVal targetFileName As String, ByVal parametersDialog As Form, ByVal ParamArray parameterValues() As Object) As ProcedureExecutionResult
           If numberOfPrintCopies < 1 Then Throw New ArgumentOutOfRangeException("numberOfCopies", "numberOfCopies must be greater than 0.")
           Dim result As ProcedureExecutionResult
           If ValidateProcedure(procedure, True, False, parameterValues) Then

               ' The default target is the user's documents folder plus the cleaned friendly name
               ' and the suffix for the chosen output option.
               If String.IsNullOrEmpty(targetFileName) Then
                   targetFileName = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Utilities.Path.CleanFileName(procedure.FriendlyName & ProcedureTypes.ExecuteProcedureInvocationGroupProcedure.GetReportOutputFileSuffix(reportOption)))
               End If
               Dim returnsOutputParameters As Boolean
               ' Any parameter whose direction is not plain input marks the result as carrying
               ' output values back in the array.
               For Each parameter As ProcedureParameter In procedure.Parameters
                   If Not parameter.Direction = ParameterDirection.Input Then
                       returnsOutputParameters = True
                       Exit For
                   End If
               Next

               If Not procedure.SpecialAction Is Nothing Then
                   Dim args As New SpecialProcedureWinFormsArguments(procedure, parametersDialog, parameterValues)
                   procedure.SpecialAction.Execute(args)
                   ' The special action decides through CloseDialog whether the parameters dialog
                   ' closes, and the result repeats that decision.
                   If args.CloseDialog AndAlso Not parametersDialog Is Nothing Then
                       parametersDialog.Close()
                       parametersDialog = Nothing
                   End If
                   result = New ProcedureExecutionResult(returnsOutputParameters, parameterValues, 0, args.CloseDialog)
               ElseIf procedure.Usage = ProcedureUsage.Report Then
                   ' With the MDI preview, the parameters dialog is closed before the report
                   ' window opens.
                   If DefaultObjects.ApplicationDescription.ReportingServicesExecutionMethod = ApplicationDescription.ReportExecutionMethod.MdiChild _
                    AndAlso Not parametersDialog Is Nothing Then
                       parametersDialog.Close()
                       parametersDialog = Nothing
                   End If
                   Select Case reportOption
                       Case ReportExecutionOption.DisplayPreview
                           ShowReportPreview(procedure, parameterValues)
                       Case ReportExecutionOption.PrintToDefaultPrinter
                           Using publisher As New ReportPrinter
                               publisher.PrintReport(procedure, numberOfPrintCopies, parameterValues)
                           End Using
                       Case ReportExecutionOption.ExportToPdf
                           ExportReport(procedure, parameterValues, targetFileName, "PDF")
                       Case ReportExecutionOption.ExportToMicrosoftExcel
                           ExportReport(procedure, parameterValues, targetFileName, "Excel")
                       Case ReportExecutionOption.ExportToImage
                           ExportReport(procedure, parameterValues, targetFileName, "Image")
                   End Select
                   ' In the other cases the dialog closes unless the procedure asks to keep it
                   ' open; the last argument of the result mirrors that.
                   If Not procedure.KeepDialogOpen AndAlso Not parametersDialog Is Nothing Then
                       parametersDialog.Close()
                       parametersDialog = Nothing
                   End If
                   result = New ProcedureExecutionResult(returnsOutputParameters, parameterValues, 0, Not procedure.KeepDialogOpen)
               Else
                   Dim accessor As New DataAccessorTypes.ProcedureAccessor(procedure)
                   Dim returnValue As Integer
                   If procedure.ReturnsRows Then
                       ' Row-returning procedures go to an exporter: the one from the procedure's
                       ' hint, or a temporary CSV exporter that only this method disposes. A file
                       ' exporter receives the target file name first.
                       Dim hint As ProcedureHint = ProcedureHint.Find(procedure.Hints)
                       ' Standard: lokale Variable mit CSV-Exporter (Dispose von Component!)
                       Dim exporter As IDataExporter
                       Dim disposeExporter As Boolean
                       If hint Is Nothing Then
                           exporter = New CsvExporter
                           ' Diesen Exporter nach Gebrauch entsorgen
                           disposeExporter = True
                       Else
                           exporter = hint.Exporter
                           disposeExporter = False
                       End If
                       Try
                           If TypeOf exporter Is IFileDataExporter Then DirectCast(exporter, IFileDataExporter).FileName = targetFileName
                           returnValue = exporter.ExportData(accessor, parameterValues)
                       Finally
                           If disposeExporter Then DirectCast(exporter, CsvExporter).Dispose()
                       End Try
                   Else
                       returnValue = accessor.ExecuteProcedure(parameterValues)
                   End If
                   ' Negative counts are clamped, so -1 becomes 0 in the result.
                   If returnValue < 0 Then returnValue = 0
                   result = New ProcedureExecutionResult(returnsOutputParameters, parameterValues, returnValue, Not procedure.KeepDialogOpen)
               End If
               ReferenceDataCache.Flush()
           Else
               result = New ProcedureExecutionResult(False, Not procedure.KeepDialogOpen)
           End If
           Return result
       End Function

       ''' <summary>
       ''' Unpacks the argument object into the main overload.
       ''' </summary>
       Public Function ExecuteProcedureNonInteractively(ByVal arguments As ProcedureExecutionArguments) As ProcedureExecutionResult
           With arguments
               Return ExecuteProcedureNonInteractively(.Procedure, .ReportOption, .NumberOfPrintCopies, .TargetFileName, .ParametersDialog, .GetParameterValues)
           End With
       End Function

       ''' <summary>
       ''' Nothing until the first instance is constructed, and again after
       ''' ResetDefaultApplicationCompleter.
       ''' </summary>
       Public Shared ReadOnly Property DefaultApplicationCompleter() As ApplicationCompleter
           Get
               Return myDefaultApplicationCompleter
           End Get
       End Property

       Public ReadOnly Property MainForm() As ApplicationMainForm
           Get
               Return myMainForm
           End Get
       End Property

       ''' <summary>
       ''' Replaceable factory. The setter rejects Nothing, but the getter returns Nothing on an
       ''' instance that did not become the default and was never assigned a factory.
       ''' </summary>
       Public Property TaskPaneControlFactory() As TaskPaneControlFactory
		Get
			Return myTaskPaneControlFactory
		End Get
		Set(ByVal value As TaskPaneControlFactory)
			If value Is Nothing Then _
			 Throw New ArgumentNullException("TaskPaneControlFactory")
			myTaskPaneControlFactory = value
		End Set
	End Property

	''' <summary>
	''' Requires select permission on the view's first table and otherwise does nothing. Adding new
	''' rows is offered only when the template allows it and insert is granted; the result opens
	''' through HandleFindResult on that table's master form.
	''' </summary>
	Public Sub ExecuteSearchTemplate(ByVal searchTemplate As FindViewSearchTemplate)
		If searchTemplate Is Nothing Then Throw New ArgumentNullException("searchTemplate")
		Dim permissions As PermissionSet = searchTemplate.Parent.FirstViewTable.Table.EditView.GetCurrentUserPermissions(myRoleMemberShipChecker)
		If permissions.IsGranted(Operations.SelectFromAllTables) Then
			HandleFindResult(searchTemplate.Parent.FirstViewTable.Table.MasterForm, FindDialog.FindPrimaryKeys(Me, searchTemplate, searchTemplate.AllowAddNew AndAlso permissions.IsGranted(Operations.InsertIntoFirstTable), searchTemplate.AllowLoadAll))
           End If
       End Sub

       ''' <summary>
       ''' Lets the next constructed completer become the default and refill DefaultObjects.
       ''' </summary>
       Public Shared Sub ResetDefaultApplicationCompleter()
		myDefaultApplicationCompleter = Nothing
	End Sub

	''' <summary>
	''' With pendingRequestsOnly False the overview opens whenever the table exists; with True it
	''' opens only when a new request is waiting for an enabled user.
	''' </summary>
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")> _
	Public Sub ShowDataChangeRequestOverviewFormIfAppropriate(ByVal pendingRequestsOnly As Boolean)
		If Not ApplicationDescription.Database.DataChangeRequestTable Is Nothing AndAlso _
		  (Not pendingRequestsOnly OrElse ApplicationDescription.Database.DataChangeRequestTable.IsNewRequestWaitingForEnabledUser) Then
               ShowDataOverview(New WinForms.DataChangeRequests.DataChangeRequestDataOverview)
           End If
       End Sub

       ''' <summary>
       ''' The stored option is an index into the days field's entries; -1 (unset) and 0 both
       ''' disable the check. Each entry's tag is the number of days to look ahead, and
       ''' Integer.MaxValue means no limit. Example: tag 7 on a Monday looks for unresolved
       ''' reminders dated before the following Monday.
       ''' </summary>
       Public Sub ShowReminderFormIfAppropriate()
           Dim reminders As TableTypes.ReminderTable = DefaultObjects.ApplicationDescription.Database.ReminderTable
           If Not reminders Is Nothing Then
               Dim daysField As FieldTypes.EnumerationField = DefaultObjects.ApplicationDescription.ReminderCheckOnStartDaysOptionField
               Dim entryIndex As Integer = DefaultObjects.ApplicationDescription.UserOptions.GetValue(Of Integer)(daysField.Name, -1)
               If entryIndex > 0 AndAlso DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions.DemandAll(True) Then
                   Dim daysAhead As Integer = DirectCast(daysField.Entries(entryIndex), FieldTypes.EnumerationField.TaggedEntry(Of Integer)).Tag
                   Dim reminderDate As Date
                   If daysAhead = Integer.MaxValue Then
                       reminderDate = Date.MaxValue.Date
                   Else
                       reminderDate = Date.Today.AddDays(daysAhead)
                   End If
                   Dim mustShow As Boolean
                   ' With the creator option above 0, all users' reminders count; otherwise only
                   ' those created by the current user. One match is enough, so the search asks
                   ' for a single key.
                   If DefaultObjects.ApplicationDescription.UserOptions.GetValue(Of Integer)("ReminderCheckOnStartCreator", -1) > 0 Then
                       mustShow = reminders.FindPrimaryKeys(New Field() {reminders.ReminderDateField, reminders.IsResolvedField}, New ComparisonType() {ComparisonType.SmallerThan, ComparisonType.Equals}, New Object() {reminderDate, False}, 1, False).Length > 0
                   Else
                       mustShow = reminders.FindPrimaryKeys(New Field() {reminders.CreationUserField, reminders.ReminderDateField, reminders.IsResolvedField}, New ComparisonType() {ComparisonType.Equals, ComparisonType.SmallerThan, ComparisonType.Equals}, New Object() {FieldTypes.SystemUserNameField.GetCurrentUserName, reminderDate, False}, 1, False).Length > 0
                   End If
                   If mustShow Then ShowDataOverview(New ReminderDataOverview)
               End If
           End If
       End Sub

       ''' <summary>
       ''' Uses the creators of the first constructed completer, which is not necessarily the
       ''' instance the caller holds.
       ''' </summary>
       Public Shared Function CreateControlUsingDefaultCreators(ByVal info As ControlCreatorInfo) As Control
           Return DefaultApplicationCompleter.ControlCreators.CreateControl(info)
       End Function

       ''' <summary>
       ''' Unlike FormByKey, this matches by table, includes hidden editors, and returns the first
       ''' one in MDI child order.
       ''' </summary>
       Public Function FindOpenDatabaseForm(ByVal table As Table) As MasterFormEditor
           If table Is Nothing Then Throw New ArgumentNullException("table")
           For Each f As Form In MainForm.MdiChildren
               Dim result As MasterFormEditor = TryCast(f, MasterFormEditor)
               If Not result Is Nothing Then
                   If result.MasterForm.Table Is table Then Return result
               End If
           Next
           Return Nothing
       End Function

       ''' <summary>
       ''' Does nothing when no editor of the table is open; otherwise it sends that editor the
       ''' reload command.
       ''' </summary>
       Public Sub RefreshDatabaseFormIfOpen(ByVal table As Table)
           If table Is Nothing Then Throw New ArgumentNullException("table")
           Dim openedForm As MasterFormEditor = FindOpenDatabaseForm(table)
           If Not openedForm Is Nothing Then
               openedForm.PerformCommand(IDataDocument.DataDocumentCommand.Reload, False)
           End If
       End Sub

       Public Sub ShowAdHocAnalysisQueryResult(ByVal query As AdHocAnalysis.QueryDefinition)
           If query Is Nothing Then Throw New ArgumentNullException("query")
           AdHocAnalysisQueryExecutionForm.ShowQuery(query)
       End Sub

       ''' <summary>
       ''' Opens the overview without initial filter values.
       ''' </summary>
       Public Sub ShowDataOverview(ByVal definition As DataOverview.DataOverviewDefinitionBase)
           If definition Is Nothing Then Throw New ArgumentNullException("definition")
           definition.EnsureDefinitionIsReady()
           DataOverviewForm.ShowDataOverview(definition, New IdentifierNameValuePairCollection(True))
       End Sub

       ''' <summary>
       ''' The definition is prepared before the filter field is checked, so the check sees the
       ''' prepared filter fields. The given value becomes the only initial filter.
       ''' </summary>
       Public Sub ShowDataOverview(ByVal definition As DataOverview.DataOverviewDefinitionBase, ByVal filterFieldName As String, ByVal initialValue As Object)
           If definition Is Nothing Then Throw New ArgumentNullException("definition")
           If String.IsNullOrEmpty(filterFieldName) Then Throw New ArgumentNullException("filterFieldName")
           If initialValue Is Nothing Then Throw New ArgumentNullException("initialValue")
           definition.EnsureDefinitionIsReady()
           If Not definition.FilterFields.Contains(filterFieldName) Then Throw New ArgumentException("filterFieldName must be contained in the definition's FilterFields.")
           Dim initialFilterFieldValues As New IdentifierNameValuePairCollection(True)
           initialFilterFieldValues.Add(filterFieldName, initialValue)
           DataOverviewForm.ShowDataOverview(definition, initialFilterFieldValues)
       End Sub

       ''' <summary>
       ''' Passes the caller's filter values on unchecked; only the definition must not be Nothing.
       ''' </summary>
       Public Sub ShowDataOverview(ByVal definition As DataOverview.DataOverviewDefinitionBase, ByVal initialFilterFieldValues As IdentifierNameValuePairCollection)
           If definition Is Nothing Then Throw New ArgumentNullException("definition")
           definition.EnsureDefinitionIsReady()
           DataOverviewForm.ShowDataOverview(definition, initialFilterFieldValues)
       End Sub

       ''' <summary>
       ''' Runs the wizard in the wizard dialog owned by the main form and returns its Boolean
       ''' result.
       ''' </summary>
       Public Function InvokeWizard(ByVal wizard As WizardBase) As Boolean
           If wizard Is Nothing Then Throw New ArgumentNullException("wizard")
           Return WizardDialog.InvokeWizard(Me.MainForm, wizard)
       End Function

       ''' <summary>
       ''' Adds one filler each for spreadsheet, word-processing and mail documents; each call adds
       ''' new instances to the collection.
       ''' </summary>
       Public Sub RegisterStandardDocumentFillers()
           DocumentFillers.Add(New MicrosoftExcelDocumentFiller)
           DocumentFillers.Add(New MicrosoftWordDocumentFiller)
           DocumentFillers.Add(New MicrosoftOutlookDocumentFiller)
       End Sub

       ''' <summary>
       ''' Filled by RegisterStandardDocumentFillers, which InitializeApplication calls near its
       ''' end.
       ''' </summary>
       Public ReadOnly Property DocumentFillers As New UniqueReferenceItemsCollection(Of MiraRex.ApplicationCreator.WinForms.DocumentFilling.IDocumentFiller)

       Private Structure MasterFormKey
           Public MasterForm As MasterForm
           Public PrimaryKey As Guid
       End Structure
   End Class
