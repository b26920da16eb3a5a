' A two-step wizard that runs every recorded procedure invocation in one procedure invocation
' group, one after another. IntroStep lets the user pick the group, or shows a group passed to the
' constructor as fixed. It scans the group's invocations to decide which report and output-folder
' fields it must enable and require. ExecutionStep then runs on a background thread and reads the
' group ID, report option, copy count and folder back from IntroStep through its properties. It
' runs each authorised invocation with its stored parameters, logging progress, and can write
' numbered output files into the chosen folder.
Imports System.Windows.Forms
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.DatabaseSchema
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.ProcedureTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.WinForms.Hints
Imports MiraRex.Utilities.Logging
Imports MiraRex.WinForms.Controls

''' <summary>
''' Executes a procedure invocation group.
''' </summary>
Public Class ExecuteProcedureInvocationGroupWizard

  Inherits WizardBase

#Region "Steps"

  ''' <summary>
  ''' Collects the group and the output preferences; the enable and required flags are recomputed
  ''' from the group's invocations whenever a value changes.
  ''' </summary>
  Private Class IntroStep

    Inherits FieldValuePairWizardStep

    ' Variables
    Private myFixedProcedureInvocationGroupId As Guid
    ''' <summary>
    ''' Comment values keyed by group ID, loaded once by CacheComments so that switching groups does
    ''' not query the database again.
    ''' </summary>
    Private myCommentsByGroupId As New Dictionary(Of Guid, Object)
    Private myProcedureInvocationGroupField As ReferenceField
    Private myCommentsField As StringField
    Private myReportOptionField As EnumerationField
    Private myReportPrintCopiesField As IntegerField
    Private myReportOrExportFolderField As FileNameField
    ''' <summary>
    ''' Set by EnableParameters when at least one runnable invocation is a report; CommitStep then
    ''' requires a report option.
    ''' </summary>
    Private myIsReportOptionNeeded As Boolean
    ''' <summary>
    ''' Set when output will be written to files, either by a data-returning procedure without a
    ''' special action or by a report exported to a file.
    ''' </summary>
    Private myIsReportOrExportFolderNeeded As Boolean

    Public Sub New(fixedProcedureInvocationGroupId As Guid)
      MyBase.New("Intro")
      myFixedProcedureInvocationGroupId = fixedProcedureInvocationGroupId
    End Sub

    Public Overrides Sub InitializeStep()
      MyBase.InitializeStep()

      ' Various
      FriendlyName = "Willkommen"
      Description = "Dieser Befehl führt einen aufgezeichneten Satz von Befehlen automatisch aus. " &
                    "Um einen Befehl aufzuzeichnen, wählen Sie den betreffenden Befehl oder Bericht und dort die Schaltfläche 'Aufzeichnen...'."

      ' Load comments
      CacheComments()

      ' Fields
      myProcedureInvocationGroupField = New ReferenceField(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable, False)
      ' Guid.Empty means no group was fixed, so the reference field stays editable; otherwise it
      ' is preset to the fixed ID.
      If myFixedProcedureInvocationGroupId = Guid.Empty Then
        ' The group can be selected
        Data.Add(myProcedureInvocationGroupField)
      Else
        ' The group must not be changed
        Data.Add(myProcedureInvocationGroupField, myFixedProcedureInvocationGroupId)
      End If

      ' A clone of the table's comments field, shown read-only; EnableParameters fills it from the
      ' cache for the selected group.
      myCommentsField = DirectCast(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable.CommentsField.Clone(True), StringField)
      myCommentsField.UserInterface = Field.UserInterfaceOption.VisibleReadOnly
      Data.Add(myCommentsField)

      myReportOptionField = New EnumerationField("ReportOption", True)
      myReportOptionField.FriendlyName = "Berichte"
      With myReportOptionField.Entries
        .Add("Preview", "Vorschau anzeigen")
        .Add("Print", "Drucken auf den Standarddrucker")
        .Add("Pdf", "Exportieren in eine PDF-Datei")
        .Add("Excel", "Exportieren in eine Microsoft Excel-Datei")
        .Add("Image", "Exportieren in eine TIFF-Datei")
      End With
      Data.Add(myReportOptionField)

      ' The Short.MaxValue argument lines up with the CShort conversion applied to the copy count
      ' when procedures are executed.
      myReportPrintCopiesField = New IntegerField("NumberOfPrintCopies", False, 1, Short.MaxValue, 1)
      myReportPrintCopiesField.FriendlyName = "Anzahl der Exemplare beim Drucken"
      Data.Add(myReportPrintCopiesField)

      myReportOrExportFolderField = New FileNameField("ReportOrExportFolder", True)
      myReportOrExportFolderField.FriendlyName = "Ordner für Dateiausgabe"
      myReportOrExportFolderField.Hints.Add(New FileNameFieldModeHint(FileNameBox.FileMode.FindFolder))
      ' Defaults the output folder to the user's Personal folder, leaving it without a default if
      ' that path comes back empty.
      Dim fileFolder = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
      If Not String.IsNullOrEmpty(fileFolder) Then myReportOrExportFolderField.DefaultValue = fileFolder
      Data.Add(myReportOrExportFolderField)

      ' Now everything is initialized
      CanGoForward = True
    End Sub

    Private Sub CacheComments()
      Dim accessor = New TableAccessor(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable)

      Using reader = accessor.ExecuteReader
        While reader.Read
          ' Dictionary.Add would throw if the same ID appeared twice in the table.
          myCommentsByGroupId.Add(DirectCast(reader("ID"), Guid), reader(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable.CommentsField.Name))
        End While
      End Using
    End Sub

    ''' <summary>
    ''' Recomputes the comment display and which output fields are enabled, based on the invocations
    ''' of the currently selected group.
    ''' </summary>
    Private Sub EnableParameters()
      Dim invocationGroupId = ProcedureInvocationGroupId

      If invocationGroupId = Guid.Empty Then
        ' Not known yet
        UIEnableField(myReportOptionField, False)
        UIEnableField(myReportPrintCopiesField, False)
        UIEnableField(myReportOrExportFolderField, False)
        Data(myCommentsField).Value = Nothing
      Else
        ' Known: load comments
        If myCommentsByGroupId.ContainsKey(invocationGroupId) Then
          Data(myCommentsField).Value = myCommentsByGroupId(invocationGroupId)
        Else
          Data(myCommentsField).Value = Nothing
        End If

        ' Determine if report output preferences is needed
        Dim invocationTable = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationTable
        Dim accessor = New DetailTableAccessor(invocationTable.ProcedureInvocationGroupField)
        myIsReportOptionNeeded = False
        ' Assigning Nothing to a Boolean sets it to False, so both flags start cleared for each
        ' recomputation.
        myIsReportOrExportFolderNeeded = Nothing
        Using reader = accessor.ExecuteReader(invocationGroupId)
          While reader.Read
            Dim invocationInfo = invocationTable.ProcedureInvocationInfoField.Deserialize(reader(invocationTable.ProcedureInvocationInfoField.Name))
            Dim procedure = DefaultObjects.ApplicationDescription.Database.Procedures(invocationInfo.ProcedureName)
            If procedure IsNot Nothing Then
              ' Same authorisation rule as ExecutionStep uses, so only invocations that will
              ' actually run affect which fields are needed.
              If procedure.IsAutomatableFromOtherUser OrElse
                 SystemUserNameField.GetCurrentUserName.Equals(reader("CreationUser")) Then
                If procedure.Usage = ProcedureUsage.Report Then
                  myIsReportOptionNeeded = True
                ElseIf procedure.ReturnsRows AndAlso (procedure.SpecialAction Is Nothing) Then
                  ' The procedure output goes to the user
                  myIsReportOrExportFolderNeeded = True
                End If
              End If
            End If
          End While
        End Using

        ' Display Report parameters if needed
        UIEnableField(myReportOptionField, myIsReportOptionNeeded)
        ' The copy count applies only when printing to the default printer.
        UIEnableField(myReportPrintCopiesField, myIsReportOptionNeeded AndAlso ReportOption.HasValue AndAlso
                      ReportOption.Value = ReportExecutionOption.PrintToDefaultPrinter)
        ' Every report option other than preview and print exports to a file, for example PDF, so
        ' a folder becomes necessary.
        If myIsReportOptionNeeded AndAlso ReportOption.HasValue AndAlso ReportOption.Value <> ReportExecutionOption.PrintToDefaultPrinter AndAlso ReportOption.Value <> ReportExecutionOption.DisplayPreview Then myIsReportOrExportFolderNeeded = True
        UIEnableField(myReportOrExportFolderField, myIsReportOrExportFolderNeeded)
      End If
    End Sub

    Public Overrides Sub CompleteEnteringStep()
      MyBase.CompleteEnteringStep()
      ' Running EnableParameters on entry makes a fixed group's comments and field states show
      ' before the user changes anything.
      EnableParameters()
    End Sub

    Public ReadOnly Property ProcedureInvocationGroupId As Guid
      Get
        Return Data(myProcedureInvocationGroupField).GuidValue()
      End Get
    End Property

    ''' <summary>
    ''' Returns Nothing while the enumeration field is empty.
    ''' </summary>
    Public ReadOnly Property ReportOption As ReportExecutionOption?
      Get
        If Data(myReportOptionField).IsDbNull Then
          Return Nothing
        Else
          Return DirectCast(Data(myReportOptionField).IntegerValue, ReportExecutionOption)
        End If
      End Get
    End Property

    Public ReadOnly Property ReportOptionFilled As ReportExecutionOption
      Get
        Dim reportOptionValue = ReportOption
        If reportOptionValue Is Nothing Then
          ' An unset option is treated as a preview, for example when the group contains no
          ' reports.
          Return ReportExecutionOption.DisplayPreview
        Else
          Return reportOptionValue.Value
        End If
      End Get
    End Property

    Public ReadOnly Property ReportPrintCopies As Integer
      Get
        Return Data(myReportPrintCopiesField).IntegerValue
      End Get
    End Property

    Public ReadOnly Property ReportOrExportFolder As String
      Get
        Return Data(myReportOrExportFolderField).StringValue
      End Get
    End Property

    ''' <summary>
    ''' Checks run in order: base validation, then the report option, then the folder, then a
    ''' confirmation; the step only advances if the user confirms the warning.
    ''' </summary>
    Public Overrides Function CommitStep() As Boolean
      If MyBase.CommitStep Then
        If myIsReportOptionNeeded AndAlso Not ReportOption.HasValue Then
          DisplayErrorMessage(myReportOptionField, "In dieser Befehlsgruppe befindet sich mindestens ein Bericht. Bitte wählen Sie, wie Berichte ausgegeben werden sollen.")
          Return False
        End If
        If myIsReportOrExportFolderNeeded AndAlso ReportOrExportFolder.Length = 0 Then
          DisplayErrorMessage(myReportOrExportFolderField, "Bitte geben Sie an, in welchen Ordner die Dateien exportiert werden sollen.")
          Return False
        End If
        Return QueryWarningMessage("Möchten Sie alle Befehle in dieser Befehlsgruppe jetzt ausführen?{0}{0}Sicherheitshinweis: Falls die Befehlsgruppe nicht von Ihnen aufgezeichnet wurde, werden die Befehle dennoch in Ihrem Namen und mit Ihren Zugriffsrechten ausgeführt. Führen Sie sie nur aus, wenn Sie sicher sind, dass die aufgezeichneten Befehle vertrauenswürdig sind.", Environment.NewLine)
      End If
      Return False
    End Function

    Public Overrides Function GetNextStep() As WizardStepBase
      ' Always continues to the execution step.
      Return New ExecutionStep
    End Function

    Private Sub IntroStep_PairValueChanged(sender As Object, e As FieldValuePairCollection.PairValueChangedEventArgs) Handles MyBase.PairValueChanged
      ' Any edited value, including a new group selection or report option, can change which
      ' fields are needed.
      EnableParameters()
    End Sub

  End Class

  ''' <summary>
  ''' Runs the group's invocations in the background, with abort support, and logs every step.
  ''' </summary>
  Private Class ExecutionStep
    Inherits LogWorkWizardStepBase

    ''' <summary>
    ''' Creates the object.
    ''' </summary>
    Public Sub New()
      MyBase.New("Execution", False)
    End Sub

    ''' <summary>
    ''' Initializes the step.
    ''' </summary>
    Public Overrides Sub InitializeStep()
      MyBase.InitializeStep()

      ' Various
      FriendlyName = "Ausführung läuft"
      Description = "Bitte warten Sie, bis die Befehle der Befehlsgruppe ausgeführt wurden."

      ' Everything is initialized
      CanAbort = True
    End Sub

    ''' <summary>
    ''' Runs off the UI thread and reads every user choice from the first IntroStep of the parent
    ''' wizard.
    ''' </summary>
    Protected Overrides Function DoWorkInBackgroundThread() As LogWorkWizardStepResult
      Dim introductionStep = Parent.GetFirstStep(Of IntroStep)

#Region "Open database"

      Dim invocationGroupTable = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable
      Dim invocationTable = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationTable
      Dim invocationGroupAccessor = New DataAccessor(invocationGroupTable)

      Dim invocationGroupRow = invocationGroupAccessor.FindRow(introductionStep.ProcedureInvocationGroupId)
      ' If the group no longer exists, the step ends successfully without running anything.
      If invocationGroupRow Is Nothing Then
        Return New LogWorkWizardStepResult(True)
      End If

#End Region

#Region "Read details"

      ' Opens the outer log action; it is closed by the final
      ' LogActionFinishedFromBackgroundThread after the loop.
      LogActionStartedFromBackgroundThread("Ausführung der Befehlsgruppe '{0}'", invocationGroupRow(invocationGroupTable.CaptionField.Name))

      ' Read details
      Dim detailAccessor = New DataAccessor(DefaultObjects.DBFactory, invocationTable.EditView, invocationTable.ProcedureInvocationGroupField)
      ' Loads the invocation rows whose group field matches this group's ID.
      detailAccessor.LoadData(False, DirectCast(invocationGroupRow("ID"), Guid))
      RemainingTimeEstimater.Start()

#End Region

#Region "Execute procedures"

      Dim invocationCount = detailAccessor.FirstTable.Rows.Count
      Dim invocationIndex As Integer = 0
      Dim executedCount As Integer = 0
      Dim webOutput As Boolean = False
      For Each invocationRow As DataRow In detailAccessor.FirstTable.Rows
        ' Abort is checked only between invocations, so a running procedure always finishes first,
        ' as the abort query message says.
        If IsAbortRequested Then Exit For

        ' Get data
        invocationIndex += 1

        Dim invocationInfo = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationTable.ProcedureInvocationInfoField.Deserialize(invocationRow(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationTable.ProcedureInvocationInfoField.Name))

        ' Find procedure
        Dim procedure = DefaultObjects.ApplicationDescription.Database.Procedures(invocationInfo.ProcedureName)
        If procedure Is Nothing Then
          LogMessageFromBackgroundThread("{0:N0} von {1:N0}: Befehl {2} existiert nicht.", invocationIndex, invocationCount, invocationInfo.ProcedureName)

        ElseIf Not procedure.IsAutomatableFromOtherUser AndAlso Not SystemUserNameField.GetCurrentUserName.Equals(invocationRow("CreationUser")) Then
          LogMessageFromBackgroundThread("{0:N0} von {1:N0}: Befehl {2} wird aus Sicherheitsgründen nicht ausgeführt, weil er von jemand anderem definiert wurde und evtl. unerwünschte Aktionen ausführen könnte.", invocationIndex, invocationCount, procedure.FriendlyName)

        Else
          LogActionStartedFromBackgroundThread("{0:N0} von {1:N0}: {2}", invocationIndex, invocationCount, procedure.FriendlyName)

          Try

            ' Read parameters
            Dim parameters(procedure.Parameters.Count - 1) As Object

            Dim parameterDescriptions As New System.Text.StringBuilder
            For i = 0 To procedure.Parameters.Count - 1
              Dim parameter = procedure.Parameters(i)
              Dim value As Object
              If invocationInfo.ParameterValues.Contains(parameter.Name) Then
                ' The value is read by parameter name, the same key used to check presence.
                value = invocationInfo.ParameterValues(parameter.Name).Value
              Else
                value = DBNull.Value
              End If
              parameters(i) = value

              ' Only editable parameters go into the description, joined with ';', for example
              ' "A;B".
              If parameter.Template.UserInterface = Field.UserInterfaceOption.Editable Then
                If parameterDescriptions.Length > 0 Then parameterDescriptions.Append(";"c)
                parameterDescriptions.Append(parameter.Template.FormatValue(value))
              End If
            Next

            ' Execute the procedure
            Dim outputFileDescription = parameterDescriptions.ToString
            If outputFileDescription.Length > 0 Then LogMessageFromBackgroundThread("Parameter: " & outputFileDescription)
            ' The description is cut to 30 characters, trimmed and prefixed with a space, so a
            ' procedure called "Liste" with description "A;B" gives the base name "Liste A;B"
            ' before CleanFileName.
            If outputFileDescription.Length > 30 Then outputFileDescription = outputFileDescription.Substring(0, 30)
            outputFileDescription = outputFileDescription.Trim
            If outputFileDescription.Length > 0 Then outputFileDescription = " " & outputFileDescription
            Dim outputFileName As String = System.IO.Path.Combine(introductionStep.ReportOrExportFolder, Utilities.Path.CleanFileName(procedure.FriendlyName & outputFileDescription))
            Dim outputFileSuffix As String
            ' For a data-returning action, the extension comes from the first file name
            ' specification of its ProcedureHint, falling back to .csv.
            If procedure.Usage = ProcedureUsage.ActionReturningData Then
              ' Use the first file name specification if the invocation is a print command
              Dim fileNameHint = procedure.Hints.FindFirst(Of ProcedureHint)()
              If fileNameHint Is Nothing OrElse fileNameHint.FileNameSpecifications.Count = 0 Then
                ' Export to a comma-separated file if the invocation is a print command without file name specification
                outputFileSuffix = ".csv"
              Else
                outputFileSuffix = IO.Path.GetExtension(fileNameHint.FileNameSpecifications(0).Specification)
              End If
              If procedure.SpecialAction Is Nothing Then
                ' The procedure output goes to the user
                webOutput = True
              End If
            ElseIf procedure.Usage = ProcedureUsage.Report Then
              ' Reports take their extension from the chosen option; CommitStep has required an
              ' option when the group contains a runnable report.
              outputFileSuffix = ExecuteProcedureInvocationGroupProcedure.GetReportOutputFileSuffix(introductionStep.ReportOption.Value)
            Else
              outputFileSuffix = String.Empty
            End If
            Dim outputFileNameTmp = outputFileName
            Dim performAction As Boolean?
            ' A file name is needed for data-returning actions and for reports exported to a file.
            ' If ReportOption is Nothing the nullable comparisons yield Nothing, which
            ' GetValueOrDefault turns into False.
            performAction = procedure.Usage = ProcedureUsage.ActionReturningData OrElse
                            (procedure.Usage = ProcedureUsage.Report AndAlso
                             introductionStep.ReportOption <> ReportExecutionOption.DisplayPreview AndAlso
                             introductionStep.ReportOption <> ReportExecutionOption.PrintToDefaultPrinter)
            If performAction.GetValueOrDefault Then
              ' Avoids overwriting: if "Liste.pdf" exists, "Liste (2).pdf" is tried, then "Liste
              ' (3).pdf", and so on until a free name is found.
              If System.IO.File.Exists(outputFileName & outputFileSuffix) Then
                Dim index = 2
                Do
                  outputFileNameTmp = outputFileName & " (" & index.ToString & ")"
                  If Not System.IO.File.Exists(outputFileNameTmp & outputFileSuffix) Then Exit Do ' Found a suitable name
                  index += 1
                Loop
              End If
              outputFileNameTmp &= outputFileSuffix
              If procedure.SpecialAction Is Nothing Then
                ' The procedure output goes to the user
                webOutput = True
              End If
              LogMessageFromBackgroundThread("Dateiname: " & IO.Path.GetFileName(outputFileNameTmp))
            End If

            ' AndAlso binds tighter than OrElse, so this branch covers any procedure with a
            ' special action, and reports when the effective option is a preview.
            If procedure.SpecialAction IsNot Nothing OrElse introductionStep.ReportOptionFilled = ReportExecutionOption.DisplayPreview AndAlso
               procedure.Usage = ProcedureUsage.Report Then
              ' Execute the command here
              ApplicationCompleter.DefaultApplicationCompleter.MainForm.Invoke(Sub() ApplicationCompleter.DefaultApplicationCompleter.ExecuteProcedureNonInteractively(New ProcedureExecutionArguments(procedure, ReportExecutionOption.DisplayPreview, 1, outputFileNameTmp, Nothing, parameters)))
              ' Waits a short moment after the UI-thread call before the next invocation.
              Threading.Thread.Sleep(100)
            Else
              ' Other procedures run directly on the background thread with the chosen option,
              ' copy count and file name.
              ApplicationCompleter.DefaultApplicationCompleter.ExecuteProcedureNonInteractively(procedure, introductionStep.ReportOptionFilled, CShort(introductionStep.ReportPrintCopies), outputFileNameTmp, Nothing, parameters)
            End If
          Finally
            executedCount += 1
            LogActionFinishedFromBackgroundThread()

            DisplayProgressAndEstimatedTimesFromBackgroundThread(executedCount, invocationCount, False, True, True)
          End Try
        End If
      Next

#End Region

      ' Opens the output folder once at the end if any invocation produced output for the user; a
      ' failure is only logged.
      If webOutput Then
        Try
          Process.Start(introductionStep.ReportOrExportFolder)
        Catch ex As Exception
          Log(ex)
        End Try
      End If

      LogActionFinishedFromBackgroundThread()

      Return New LogWorkWizardStepResult(True)
    End Function

    Public Overrides Function GetAbortQueryMessage() As String
      Return "Möchten Sie die Ausführung nach dem laufenden Befehl abbrechen?"
    End Function

  End Class

#End Region

  ''' <summary>
  ''' Creates the object.
  ''' </summary>
  Public Sub New(fixedProcedureInvocationGroupId As Guid)
    ' The wizard starts with IntroStep, which supplies ExecutionStep as its next step.
    MyBase.New(New IntroStep(fixedProcedureInvocationGroupId))
  End Sub

  ''' <summary>
  ''' Retrieves the title of this wizard.
  ''' </summary>
  ''' <value>The title of this wizard.</value>
  Public Overrides ReadOnly Property Title As String
    Get
      Return "Befehlsgruppe ausführen"
    End Get
  End Property

  ''' <summary>
  ''' Nothing happens here; the execution is done in ExecutionStep's background method.
  ''' </summary>
  Protected Overrides Sub DoWork()
  End Sub

End Class
