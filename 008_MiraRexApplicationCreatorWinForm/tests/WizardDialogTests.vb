Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities.Trees
Imports Xunit

''' <summary>
''' Runs one wizard through a dialog that shows every step kind, then runs a second wizard that is
''' cancelled.
''' </summary>
Public Class WizardDialogTests

  ' The steps of a wizard as a program writes them: 007's step kinds, each opening the way on.
  Private Class NameStep
    Inherits FieldValuePairWizardStep
    Public Sub New()
      MyBase.New("Name", New StringField("Customer", False, 1, 40))
      ' Weiter is enabled from the start; only the empty mandatory field holds the wizard back.
      CanGoForward = True
    End Sub
    ''' <summary>
    ''' The steps form a chain: Name, Colour, Fruit, Values, Plan, then Work. Each GetNextStep
    ''' returns a new instance.
    ''' </summary>
    Public Overrides Function GetNextStep() As WizardStepBase
      Return New ColourStep
    End Function
  End Class

  Private Class ColourStep
    Inherits CheckableStringCollectionWizardStep
    Public Sub New()
      MyBase.New("Colours")
      Data.Add(New TextBooleanPair("Rot"))
      ' The grid must list these in insertion order, Rot before Blau.
      Data.Add(New TextBooleanPair("Blau") With {.Checked = True})
      CanGoForward = True
      CanGoBack = True
    End Sub
    Public Overrides Function GetNextStep() As WizardStepBase
      Return New FruitStep
    End Function
  End Class

  Private Class FruitStep
    Inherits CheckableStringTreeWizardStep
    Public Sub New()
      MyBase.New("Fruit")
      ' One root node with one child; the test reads "Apfel" as the first child of the first root.
      Dim fruit As New Node(Of TextBooleanPair)(New TextBooleanPair("Obst"))
      fruit.Nodes.Add(New Node(Of TextBooleanPair)(New TextBooleanPair("Apfel")))
      Data.Nodes.Add(fruit)
      CanGoForward = True
      CanGoBack = True
    End Sub
    Public Overrides Function GetNextStep() As WizardStepBase
      Return New ValuesStep
    End Function
  End Class

  Private Class ValuesStep
    Inherits AddRemoveValuesWizardStep
    Public Sub New()
      MyBase.New("Values", New StringField("Value", False, 1, 20))
      ' A single entry, so the step's list box shows exactly one item.
      Data.Add(New AddRemoveValuesWizardStepEntry("A", "A"))
      CanGoForward = True
      CanGoBack = True
    End Sub
    Public Overrides Function GetNextStep() As WizardStepBase
      Return New PlanStep
    End Function
  End Class

  Private Class PlanStep
    Inherits GraphWizardStepBase
    Public Sub New()
      MyBase.New("Plan")
      Graph = New Microsoft.Msagl.Drawing.Graph
      CanGoForward = True
      CanGoBack = True
    End Sub
    Public Overrides Function GetNextStep() As WizardStepBase
      Return New WorkStep
    End Function
  End Class

  ''' <summary>
  ''' The last step in the chain, shown with the finishing log control.
  ''' </summary>
  Private Class WorkStep
    Inherits LogWorkWizardStepBase
    Public Sub New()
      MyBase.New("Work", False)
    End Sub
    Protected Overrides Function DoWorkInBackgroundThread() As LogWorkWizardStepResult
      Return New LogWorkWizardStepResult(True)
    End Function
  End Class

  Private Class OrderWizard
    Inherits WizardBase
    ''' <summary>
    ''' Set only by DoWork, so it tells a finished run from a cancelled one.
    ''' </summary>
    Public WorkDone As Boolean
    Public Sub New()
      MyBase.New(New NameStep)
    End Sub
    Public Overrides ReadOnly Property Title As String
      Get
        Return "Bestellung"
      End Get
    End Property
    Protected Overrides Sub DoWork()
      WorkDone = True
    End Sub
  End Class

  ''' <summary>
  ''' Waits up to 10 seconds for the button to become enabled, pumping messages every 20 ms so the
  ''' dialog can update meanwhile; the assert names the button that stayed disabled.
  ''' </summary>
  Private Shared Sub Click(ByVal dialog As Form, ByVal text As String)
    Dim button As Button = Program.ControlsOf(Of Button)(dialog).Single(Function(b) b.Text = text)
    Dim deadline As Date = Date.Now.AddSeconds(10)
    While Not button.Enabled AndAlso Date.Now < deadline
      Application.DoEvents()
      Threading.Thread.Sleep(20)
    End While
    Assert.True(button.Enabled, text)
    ' A click moves the focus first, which hands the entered values on.
    button.Focus()
    button.PerformClick()
    ' Lets the dialog handle the messages the click caused before the caller inspects it.
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' The dialog shows each step of a wizard in its control, goes forward and back, and finishes the work; a
  ''' second run is cancelled.
  ''' </summary>
  <Fact>
  Public Sub WizardDialogWalksThroughTheStepControls()
    Dim completer As ApplicationCompleter = Program.Start(Program.CreateDescription())
    Dim wizard As New OrderWizard
    Dim shown As New List(Of Type)
    Dim messages As New List(Of String)
    Dim finished As Boolean
    Dialogs.Answer(Of WizardDialog)(
      Sub(dialog)
        ' Finds the panel by name anywhere in the dialog and requires exactly one visible step
        ' control in it.
        Dim visibleStep = Function() dialog.Controls.Find("CStepControlPanel", True).Single.Controls.Cast(Of Control).Single(Function(c) c.Visible)
        shown.Add(visibleStep().GetType)
        ' An empty mandatory field keeps the wizard on its step, with the field's message.
        Dialogs.Answer(Of Form)(Sub(box)
                                  messages.Add(box.Text)
                                  box.Close()
                                End Sub, Sub() Click(dialog, "&Weiter >"))
        Assert.IsType(Of NameStep)(wizard.CurrentStep)
        Program.ControlsOf(Of FieldEntry)(dialog).Single.FieldValue("Customer") = "Meier"
        ' Four clicks go from Name to Plan, adding four control types; shown then holds five.
        For index As Integer = 1 To 4
          Click(dialog, "&Weiter >")
          shown.Add(visibleStep().GetType)
        Next
        ' The step controls show their steps' data.
        Dim controls As Control() = dialog.Controls.Find("CStepControlPanel", True).Single.Controls.Cast(Of Control).ToArray
        ' Index 1 to 3 are the Colour, Fruit and Values controls, since earlier step controls stay
        ' in the panel in the order they were shown; cell 1 carries the text.
        Assert.Equal({"Rot", "Blau"}, From row As DataGridViewRow In Program.ControlsOf(Of DataGridView)(controls(1)).Single.Rows Select row.Cells(1).Value)
        Assert.Equal("Apfel", Program.ControlsOf(Of TreeView)(controls(2)).Single.Nodes(0).Nodes(0).Text)
        Assert.Equal(1, Program.ControlsOf(Of ListBox)(controls(3)).Single.Items.Count)
        ' Back from Plan to Values.
        Click(dialog, "< &Zurück")
        Assert.IsType(Of ValuesStep)(wizard.CurrentStep)
        ' Two clicks go Values, Plan, Work; the sixth control type recorded is the finishing log
        ' control.
        Click(dialog, "&Weiter >")
        Click(dialog, "&Weiter >")
        shown.Add(visibleStep().GetType)
        Click(dialog, "&Fertigstellen")
      End Sub, Sub() finished = completer.InvokeWizard(wizard))
    Assert.True(finished)
    Assert.Equal({"Bestellung"}, messages)
    Assert.Equal({GetType(FieldValuePairWizardStepControl), GetType(CheckableStringCollectionWizardStepControl), GetType(CheckableStringTreeWizardStepControl),
                  GetType(AddRemoveValuesWizardStepControl), GetType(GraphWizardStepControl), GetType(LogAndFinishWorkWizardStepControl)}, shown)
    Assert.True(wizard.WorkDone)
    ' The NameStep instance still holds the value typed into its FieldEntry.
    Assert.Equal("Meier", wizard.GetFirstStep(Of NameStep)()("Customer"))

    Dim cancelled As New OrderWizard
    ' Cancelling on the first step makes InvokeWizard return False, and DoWork never runs.
    Dialogs.Answer(Of WizardDialog)(Sub(dialog) Click(dialog, "Abbrechen"), Sub() Assert.False(completer.InvokeWizard(cancelled)))
    Assert.True(cancelled.IsAborted)
    Assert.False(cancelled.WorkDone)
  End Sub

End Class
