Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports Xunit

''' <summary>
''' Tests of WizardBase navigation built from small private step classes and a NameWizard whose
''' DoWork only sets a flag. NameStep holds a mandatory name field and leads to LastStep, which
''' allows going back and finishing. NoAbortStep turns off aborting and leads to SkippedStep, which
''' reports itself as not applicable. Each test calls SampleDescription.Create first to reset the
''' shared defaults, then Invoke before any navigation.
''' </summary>
Public Class WizardTests

  Private Class NameStep
    Inherits FieldValuePairWizardStep
    ''' <summary>
    ''' Left empty, this field stops GoForward with its message, as the first test checks.
    ''' </summary>
    Public ReadOnly NameField As New StringField("Name", False, 1, 40)
    Public Sub New()
      MyBase.New("NameStep")
      Data.Add(NameField)
      CanGoForward = True
    End Sub
    Public Overrides Function GetNextStep() As WizardStepBase
      Return New LastStep()
    End Function
  End Class

  Private Class LastStep
    Inherits FieldValuePairWizardStep
    Public Sub New()
      MyBase.New("LastStep")
      CanGoBack = True
      CanFinish = True
    End Sub
  End Class

  Private Class NoAbortStep
    Inherits FieldValuePairWizardStep
    Public Sub New()
      MyBase.New("NoAbortStep")
      CanAbort = False
      CanGoForward = True
    End Sub
    Public Overrides Function GetNextStep() As WizardStepBase
      Return New SkippedStep()
    End Function
  End Class

  Private Class SkippedStep
    Inherits FieldValuePairWizardStep
    Public Sub New()
      MyBase.New("SkippedStep")
    End Sub
    Public Overrides ReadOnly Property IsApplicable As Boolean
      Get
        ' Returning False makes this step unusable as a successor, so the wizard cannot move past
        ' NoAbortStep.
        Return False
      End Get
    End Property
  End Class

  Private Class NameWizard
    Inherits WizardBase
    ''' <summary>
    ''' Only DoWork sets this, so the first test reads it to confirm that Finish ran the work.
    ''' </summary>
    Public WorkDone As Boolean
    Public Sub New()
      MyBase.New(New NameStep())
    End Sub
    Public Sub New(firstStep As WizardStepBase)
      MyBase.New(firstStep)
    End Sub
    Public Overrides ReadOnly Property Title As String
      Get
        Return "Name"
      End Get
    End Property
    Protected Overrides Sub DoWork()
      WorkDone = True
    End Sub
  End Class

  ''' <summary>
  ''' A step with an empty mandatory field stops the wizard with the field's message; once filled, the wizard goes
  ''' on, back (keeping the value) and forward again, and finishing does its work.
  ''' </summary>
  <Fact>
  Public Sub WizardChecksEachStepBeforeGoingOnAndFinishes()
    ' Clears the shared DefaultObjects before the wizard is built, so each test starts from the
    ' same state.
    SampleDescription.Create()
    Dim wizard As New NameWizard
    Dim messages As New List(Of String)
    ' Collecting the messages lets the test compare the exact text of the failed check.
    AddHandler wizard.ErrorMessage, Sub(sender, e) messages.Add(e.Message)
    wizard.Invoke()
    Assert.False(wizard.GoForward())
    Assert.Equal({"Das Feld Name muss ausgefüllt werden."}, messages)

    Dim first As NameStep = wizard.GetFirstStep(Of NameStep)()
    first(first.NameField) = "Meier"
    Assert.True(wizard.GoForward())
    Assert.IsType(Of LastStep)(wizard.CurrentStep)
    Assert.True(wizard.GoBack())
    ' The value set before GoForward survives GoBack, so the step kept its data.
    Assert.Equal("Meier", first(first.NameField))
    Assert.True(wizard.GoForward())
    Assert.True(wizard.Finish())
    Assert.True(wizard.WorkDone)
  End Sub

  ''' <summary>
  ''' The wizard takes CanAbort from the step it enters, and where no applicable step follows, the wizard stays on the current one.
  ''' </summary>
  <Fact>
  Public Sub WizardFollowsTheCurrentStepAndStaysOnItWithoutAnApplicableNextStep()
    SampleDescription.Create()
    Dim wizard As New NameWizard(New NoAbortStep())
    wizard.Invoke()
    Assert.False(wizard.CanAbort)
    ' The only next step is not applicable, so GoForward throws instead of moving, and the step
    ' list still holds one step.
    Assert.Throws(Of InvalidOperationException)(Function() wizard.GoForward())
    Assert.IsType(Of NoAbortStep)(wizard.CurrentStep)
    Assert.Equal(1, wizard.Steps.Count)
  End Sub

End Class
