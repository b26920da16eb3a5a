' First step of the row merger wizard. It collects the source row, the target row, an optional log
' file and whether to skip the trial simulation. These four values are kept as field/value pairs
' in Data. The constructor fixes the table and the source key, and InitializeStep creates the
' fields; the Target, LogFileName and SkipSimulation properties then read the user's current input
' from Data. CommitStep requires two different rows and asks for confirmation only when the merge
' runs directly. GetNextStep passes the inverted skip flag to MergeStep.
Imports MiraRex.ApplicationCreator

Imports MiraRex.Configuration
Imports MiraRex.ApplicationCreator.Wizards

Namespace RowMergerWizardSteps

  ''' <summary>
  ''' Dieser Schritt ermöglicht das Wählen des Ziel-Datensatzes, in den der
  ''' Ursprungs-Datensatz zusammengeführt werden soll.
  ''' </summary>
  Public Class IntroStep
    Inherits FieldValuePairWizardStep

    Private mySourcePrimaryKeyField As MiraRex.ApplicationCreator.FieldTypes.ReferenceField
    Private myTargetPrimaryKeyField As MiraRex.ApplicationCreator.FieldTypes.ReferenceField
    Private mySkipSimulationField As MiraRex.ApplicationCreator.FieldTypes.BooleanField
    Private myLogFileNameField As MiraRex.ApplicationCreator.FieldTypes.FileNameField

    Friend Sub New(ByVal table As Table, ByVal sourcePrimaryKey As Guid)
      MyBase.New("Intro")

      If table Is Nothing Then
        Throw New ArgumentNullException("table")
      End If

      ' Guid.Empty counts as a missing key and is rejected like a null argument.
      If sourcePrimaryKey = Guid.Empty Then
        Throw New ArgumentNullException("sourcePrimaryKey")
      End If

      _Table = table
      _SourcePrimaryKey = sourcePrimaryKey
    End Sub

    ''' <summary>
    ''' Bereitet diesen Schritt vor.
    ''' </summary>
    Public Overrides Sub InitializeStep()
      MyBase.InitializeStep()

      FriendlyName = Table.FriendlyName & " zusammenführen"

      Description = String.Format(
          "Mit diesem Befehl können Sie den gewählten Ursprungs-{0}-Datensatz " &
          "mit einem Ziel-{0}-Datensatz zusammenführen. Alle vom " &
          "Ursprungsdatensatz abhängigen anderen Datensätze werden dabei auf den " &
          "Zieldatensatz umgebucht bzw. gelöscht, falls eine Umbuchung nicht " &
          "möglich ist, weil ein entsprechender abhängiger Datensatz für den " &
          "Zieldatensatz bereits existiert. Geben Sie bitte an, in welchen " &
          "Zieldatensatz der Ursprungsdatensatz überführt werden soll.",
          Table.FriendlyName)

      ' The fields are created here and not in the constructor. The properties that read Data
      ' through these fields therefore need InitializeStep to have run first.
      mySourcePrimaryKeyField = New MiraRex.ApplicationCreator.FieldTypes.ReferenceField("SourcePrimaryKey", False, Table, MiraRex.ApplicationCreator.FieldTypes.ReferenceField.ReferenceType.OneToMany, False)
      mySourcePrimaryKeyField.FriendlyName = "Ursprungs-" & Table.FriendlyName
      mySourcePrimaryKeyField.UserInterface = MiraRex.ApplicationCreator.Field.UserInterfaceOption.Editable
      ' The source field starts with the row given to the constructor. The target field is added
      ' without a value for the user to choose.
      Data.Add(mySourcePrimaryKeyField, SourcePrimaryKey)

      myTargetPrimaryKeyField = New MiraRex.ApplicationCreator.FieldTypes.ReferenceField("TargetPrimaryKey", False, Table, MiraRex.ApplicationCreator.FieldTypes.ReferenceField.ReferenceType.OneToMany, False)
      myTargetPrimaryKeyField.FriendlyName = "Ziel-" & Table.FriendlyName
      Data.Add(myTargetPrimaryKeyField)

      myLogFileNameField = New MiraRex.ApplicationCreator.FieldTypes.FileNameField("LogFileName", True, "*.txt", "Textdatei")
      myLogFileNameField.FriendlyName = "Optional: Ausführliches Protokoll erzeugen"
      ' The hint puts the file name box into save mode, since the log file is written and not
      ' read.
      myLogFileNameField.Hints.Add(New MiraRex.ApplicationCreator.WinForms.Hints.FileNameFieldModeHint(MiraRex.WinForms.Controls.FileNameBox.FileMode.Save))
      Data.Add(myLogFileNameField)

      mySkipSimulationField = New MiraRex.ApplicationCreator.FieldTypes.BooleanField("SkipSimulation", False)
      mySkipSimulationField.FriendlyName = "Probe-Simulation überspringen, sofort ausführen"
      Data.Add(mySkipSimulationField)

      CanGoForward = True
    End Sub

    Private ReadOnly _Table As Table

    Public ReadOnly Property Table As Table
      Get
        Return _Table
      End Get
    End Property

    Private ReadOnly _SourcePrimaryKey As Guid

    Public ReadOnly Property SourcePrimaryKey As Guid
      Get
        Return _SourcePrimaryKey
      End Get
    End Property

    Public Property TargetPrimaryKey As Guid
      Get
        ' The value is read from Data each time, so it reflects the user's latest choice.
        Return Data(myTargetPrimaryKeyField).GuidValue
      End Get
      Set(value As Guid)
        FieldValue(myTargetPrimaryKeyField) = value
      End Set
    End Property

    Public ReadOnly Property LogFileName As String
      Get
        Return Data(myLogFileNameField).StringValue()
      End Get
    End Property

    Public Property SkipSimulation As Boolean
      Get
        Return Data(mySkipSimulationField).IsTrue
      End Get
      Set(value As Boolean)
        FieldValue(mySkipSimulationField) = value
      End Set
    End Property


    Public Function GetConfirmationMessage() As String
      ' Index {3} is Environment.NewLine. Each row description therefore stands between blank
      ' lines, between the table name and the closing question.
      Return String.Format("Möchten Sie den Datensatz {0}" &
                           "{3}{3}{1}{3}{3}" &
                           "in den Datensatz" &
                           "{3}{3}{2}{3}{3}" &
                           "übergehen und anschließend löschen lassen?",
                           Table.FriendlyName,
                           Table.RowDescription(UnitTestTransaction, SourcePrimaryKey),
                           Table.RowDescription(UnitTestTransaction, TargetPrimaryKey),
                           Environment.NewLine)
    End Function

    Public Overrides Function CommitStep() As Boolean
      If MyBase.CommitStep Then
        ' Identical source and target keys are refused with an error, and the step stays open.
        If SourcePrimaryKey = TargetPrimaryKey Then
          DisplayErrorMessage("Sie müssen bitte zwei unterschiedliche Datensätze wählen.")
        Else
          ' Only a direct merge without simulation asks for confirmation. With simulation the step
          ' commits without asking.
          If SkipSimulation Then
            Return QueryWarningMessage(GetConfirmationMessage())
          Else
            Return True
          End If
        End If
      End If

      Return False
    End Function

    Public Overrides Function GetNextStep() As WizardStepBase
      ' For example, SkipSimulation = False creates MergeStep(True).
      Return New MergeStep(Not SkipSimulation)
    End Function

  End Class

End Namespace
