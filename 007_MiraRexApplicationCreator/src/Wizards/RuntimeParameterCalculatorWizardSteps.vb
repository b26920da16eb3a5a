' Builds a wizard that decides, for each input field of a condition, whether its value is asked
' for when the query runs, computed automatically, or both. The intro step offers a calculate
' checkbox per field the calculator factory supports and a query checkbox per field; going forward
' creates one calculation step per ticked calculate box, then the names step if any field is
' queried, then the finish step. Both completers must run intro first: it rebuilds the condition's
' definitions, which the names step then labels by position. Calculation steps turn their fields
' into calculators.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards
    ''' <summary>
    ''' Owns the per-field checkboxes and the calculation steps, so later steps ask it for routing
    ''' and for the list of fields to query.
    ''' </summary>
    Public Class AdHocAnalysisRuntimeParameterDefinitionWizardIntroStep
        Inherits FieldValuePairWizardStep
        Implements IAdHocAnalysisRuntimeConditionCompleter

        Private myCondition As ConditionBase
        Private myCalculateFields As New List(Of BooleanField)
        Private myQueryAtRuntimeFields As New List(Of BooleanField)
        ''' <summary>
        ''' These dictionaries are keyed by the BooleanField instances created in InitializeStep, so
        ''' lookups only work with those same objects.
        ''' </summary>
        Private myCalculatorsByCalculateField As New Dictionary(Of BooleanField, RuntimeParameterCalculatorBase)
        Private myInputFieldsByCalculateField As New Dictionary(Of BooleanField, InputField)
        Private myInputFieldsByQueryAtRuntimeField As New Dictionary(Of BooleanField, InputField)
        Private myCalculationSteps As New List(Of AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase)
        ''' <summary>
        ''' Rebuilt on every GetNextStep call; CompleteCondition takes each ticked field's
        ''' calculation step from here, so GetNextStep must have run with the box ticked before
        ''' completing.
        ''' </summary>
        Private myCalculationStepsByCalculateField As New Dictionary(Of BooleanField, AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase)

        Public Sub New(ByVal condition As ConditionBase)
            MyBase.New("Intro")
            If condition Is Nothing Then Throw New ArgumentNullException("condition")
            myCondition = condition
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.FriendlyName = "Aktionen wählen"
            Me.Description = "Bitte wählen Sie die Parameter, die erst zur Laufzeit der Abfrage bestimmt werden sollen:"

            For Each inputField As InputField In myCondition.InputFields
                ' Looked up by field name; Nothing means no stored definition, and both checkboxes
                ' then keep their initial values.
                Dim runtimeParameterDefinition As RuntimeParameterDefinition = myCondition.RuntimeParameterDefinitions(inputField.Name)

                ' A Nothing calculator means the factory offers no calculation for this field, so
                ' no calculate checkbox is added for it.
                Dim calculator As RuntimeParameterCalculatorBase = QueryDefinition.RuntimeParameterCalculatorFactories.CreateCalculator(inputField)
                If calculator IsNot Nothing Then
                    Dim calculateField As New BooleanField("Calculate" & inputField.Name)
                    calculateField.FriendlyName = "'" & inputField.FriendlyName & "' automatisch berechnen"
                    myCalculateFields.Add(calculateField)
                    MyBase.Data.Add(calculateField)

                    ' A stored calculator both ticks the box and replaces the fresh one, so the
                    ' calculation step is later built by the stored calculator's CreateWizardStep.
                    If runtimeParameterDefinition IsNot Nothing AndAlso runtimeParameterDefinition.Calculator IsNot Nothing Then
                        MyBase.Data(calculateField).Value = True
                        calculator = runtimeParameterDefinition.Calculator
                    End If

                    myCalculatorsByCalculateField.Add(calculateField, calculator)
                    myInputFieldsByCalculateField.Add(calculateField, inputField)
                End If

                ' Every input field gets a query checkbox whether or not it can be calculated, so
                ' a field may be both queried and calculated.
                Dim queryAtRuntimeField As New BooleanField("Query" & inputField.Name)
                queryAtRuntimeField.FriendlyName = "'" & inputField.FriendlyName & "' abfragen"
                myQueryAtRuntimeFields.Add(queryAtRuntimeField)
                myInputFieldsByQueryAtRuntimeField.Add(queryAtRuntimeField, inputField)
                MyBase.Data.Add(queryAtRuntimeField)
                If runtimeParameterDefinition IsNot Nothing Then MyBase.Data(queryAtRuntimeField).Value = runtimeParameterDefinition.QueryAtRuntime
            Next

            Me.CanGoForward = True
        End Sub

        ''' <summary>
        ''' Creates new calculation step instances on every call, so ticking or unticking boxes
        ''' after going back is reflected; each new step shows values from the condition's stored
        ''' calculator through GetCalculator.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            myCalculationSteps.Clear()
            myCalculationStepsByCalculateField.Clear()
            For Each calculateField As BooleanField In myCalculateFields
                If IsTrue(calculateField) Then
                    Dim calculationStep As AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase = myCalculatorsByCalculateField(calculateField).CreateWizardStep(myCondition, myInputFieldsByCalculateField(calculateField))
                    myCalculationSteps.Add(calculationStep)
                    myCalculationStepsByCalculateField.Add(calculateField, calculationStep)
                End If
            Next

            ' Step order: all calculation steps first, then the names step if any query box is
            ' ticked, otherwise straight to finish.
            If myCalculationSteps.Count > 0 Then
                Return myCalculationSteps(0)
            ElseIf Me.GetInputFieldsToQueryAtRuntime.Count > 0 Then
                Return New AdHocAnalysisRuntimeParameterDefinitionNamesStep()
            Else
                Return New AdHocAnalysisRuntimeParameterDefinitionWizardFinishStep()
            End If
        End Function

        ''' <summary>
        ''' Returns a deferred LINQ query, so each enumeration reflects the checkboxes at that
        ''' moment; order follows the condition's input fields.
        ''' </summary>
        Public Function GetInputFieldsToQueryAtRuntime() As IEnumerable(Of InputField)
            Return From f As BooleanField In myQueryAtRuntimeFields
                   Where IsTrue(f)
                   Select myInputFieldsByQueryAtRuntimeField(f)
        End Function

        Public Function GetNextStepForCalculateStep() As WizardStepBase
            ' Uses the wizard's current step index directly as a position in myCalculationSteps:
            ' with the intro at index 0 and the calculation steps right after it, being on the
            ' first calculation step (index 1) returns the second one, and on the last of two
            ' (index 2) the check 2 < 2 fails and routing moves on to names or finish.
            If MyBase.Parent.CurrentStepIndex < myCalculationSteps.Count Then
                Return myCalculationSteps(MyBase.Parent.CurrentStepIndex)
            ElseIf Me.GetInputFieldsToQueryAtRuntime.Count > 0 Then
                Return New AdHocAnalysisRuntimeParameterDefinitionNamesStep()
            Else
                Return New AdHocAnalysisRuntimeParameterDefinitionWizardFinishStep()
            End If
        End Function

        Public Sub CompleteCondition(ByVal condition As ConditionBase) Implements IAdHocAnalysisRuntimeConditionCompleter.CompleteCondition
            ' Clearing first drops definitions for fields no longer ticked; query definitions are
            ' then added before calculate ones, in input field order, which the names step's
            ' CompleteCondition depends on.
            condition.RuntimeParameterDefinitions.Clear()

            For Each queryAtRuntimeField As BooleanField In myQueryAtRuntimeFields
                If IsTrue(queryAtRuntimeField) Then condition.RuntimeParameterDefinitions.Add(New RuntimeParameterDefinition With {.InputFieldName = myInputFieldsByQueryAtRuntimeField(queryAtRuntimeField).Name, .QueryAtRuntime = True})
            Next
            For Each calculateField As BooleanField In myCalculateFields
                If IsTrue(calculateField) Then
                    ' A field ticked for both reuses the definition just added, so it ends up with
                    ' QueryAtRuntime True and a calculator; a calculate-only field gets a new
                    ' definition with QueryAtRuntime left unset.
                    Dim runtimeParameterDefinition As RuntimeParameterDefinition = condition.RuntimeParameterDefinitions(myInputFieldsByCalculateField(calculateField).Name)
                    If runtimeParameterDefinition Is Nothing Then runtimeParameterDefinition = condition.RuntimeParameterDefinitions.Add(New RuntimeParameterDefinition With {.InputFieldName = myInputFieldsByCalculateField(calculateField).Name})
                    ' The calculation step must already have been initialized, since
                    ' CreateCalculator reads the fields created in its InitializeStep.
                    runtimeParameterDefinition.Calculator = myCalculationStepsByCalculateField(calculateField).CreateCalculator()
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Base for one calculation page per input field; subclasses add their fields, preload them
    ''' from a stored calculator of their own type and turn the entered values into a new
    ''' calculator.
    ''' </summary>
    Public MustInherit Class AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase
        Inherits FieldValuePairWizardStep

        Private myInputField As InputField
        Private myCondition As ConditionBase

        Protected Sub New(ByVal condition As ConditionBase, ByVal inputField As InputField)
            ' The step name combines the input field name with a fixed suffix, giving each field's
            ' calculation step its own name.
            MyBase.New(inputField.Name & "CalculationDefinition")
            If condition Is Nothing Then Throw New ArgumentNullException("condition")
            myInputField = inputField
            myCondition = condition
            MyBase.FriendlyName = "'" & inputField.FriendlyName & "' berechnen"
            ' Set at construction so every calculation step can move on without further checks.
            CanGoForward = True
        End Sub

        Public Overrides Function GetNextStep() As WizardStepBase
            ' Routing goes back through the wizard's first intro step, which picks the next
            ' calculation step or the names or finish step.
            Return MyBase.Parent.GetFirstStep(Of AdHocAnalysisRuntimeParameterDefinitionWizardIntroStep)().GetNextStepForCalculateStep()
        End Function

        Protected ReadOnly Property Condition() As ConditionBase
            Get
                Return myCondition
            End Get
        End Property

        Protected ReadOnly Property InputField() As InputField
            Get
                Return myInputField
            End Get
        End Property

        Protected Function GetCalculator(Of T As RuntimeParameterCalculatorBase)() As T
            ' Returns Nothing when no definition exists for this field or its calculator is of
            ' another type, e.g. a stored IntegerRuntimeParameterCalculator requested as
            ' DateRuntimeParameterCalculator; callers then keep their field defaults.
            Dim parameterDefinition As RuntimeParameterDefinition = Me.Condition.RuntimeParameterDefinitions(Me.InputField.Name)
            If parameterDefinition Is Nothing Then Return Nothing
            Return TryCast(parameterDefinition.Calculator, T)
        End Function

        Public MustOverride Function CreateCalculator() As RuntimeParameterCalculatorBase
    End Class

    ''' <summary>
    ''' Collects the eight settings of a DateRuntimeParameterCalculator, numbered 1 to 8 in the
    ''' labels: start offsets, start point, weekday, finish offsets, described on the page as
    ''' starting from the current date.
    ''' </summary>
    Public Class AdHocAnalysisRuntimeParameterDefinitionDateCalculationStep
        Inherits AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase

        Public Sub New(ByVal condition As ConditionBase, ByVal field As InputField)
            MyBase.New(condition, field)
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.Description = "In den folgenden Schritten können Sie ausgehend vom aktuellen Tagesdatum das zu errechnende Datum definieren:"

            ' Offsets are created with Integer.MinValue and Integer.MaxValue as bounds, so
            ' negative values are possible; the labels call them adding or subtracting.
            myStartOffsetYearsField = New IntegerField("StartOffsetYears", False, Integer.MinValue, Integer.MaxValue, 0)
            myStartOffsetYearsField.FriendlyName = "1. Jahre addieren bzw. abziehen"
            MyBase.Data.Add(myStartOffsetYearsField)

            myStartOffsetMonthsField = New IntegerField("StartOffsetMonths", False, Integer.MinValue, Integer.MaxValue, 0)
            myStartOffsetMonthsField.FriendlyName = "2. Monate addieren bzw. abziehen"
            MyBase.Data.Add(myStartOffsetMonthsField)

            myStartOffsetDaysField = New IntegerField("StartOffsetDays", False, Integer.MinValue, Integer.MaxValue, 0)
            myStartOffsetDaysField.FriendlyName = "3. Tage addieren bzw. abziehen"
            MyBase.Data.Add(myStartOffsetDaysField)

            myStartPointField = New EnumerationField("StartPoint", False)
            myStartPointField.FriendlyName = "4. Folgenden Tag ansteuern"
            ' Loops over the enum's numeric range, so each value from Day through
            ' LastInTwoYearPeriod gets an entry only if the members in between are contiguous.
            For startPoint As DateRuntimeParameterCalculatorStartPoint = DateRuntimeParameterCalculatorStartPoint.Day To DateRuntimeParameterCalculatorStartPoint.LastInTwoYearPeriod
                ' Keys are the member names; display text comes from ordered replacements.
                ' TwoYearPeriod is replaced before Year, so LastInTwoYearPeriod becomes "Letzter
                ' Tag der Zwei-Jahres-Periode"; with Year first it would turn into "Letzter Tag
                ' Twodes JahresPeriod".
                myStartPointField.Entries.Add(startPoint.ToString(), startPoint.ToString().Replace("Day", "(nicht ändern)").Replace("FirstIn", "Erster Tag ").Replace("LastIn", "Letzter Tag ").Replace("Week", "der Woche").Replace("Month", "des Monats").Replace("Quarter", "des Quartals").Replace("TwoYearPeriod", "der Zwei-Jahres-Periode").Replace("Year", "des Jahres"))
            Next
            ' Day is the entry shown as "(nicht ändern)", the no-change choice.
            myStartPointField.DefaultValue = DateRuntimeParameterCalculatorStartPoint.Day
            MyBase.Data.Add(myStartPointField)

            ' The label allows leaving it empty; names are listed Sunday first, as in DayOfWeek
            ' where Sunday is 0, and OnlyThisDayOfWeek reads the field as DayOfWeek?.
            myOnlyThisDayOfWeekField = New EnumerationField("OnlyThisDay", True, {"Sonntag", "Montag", "Dienstag", "Mittwoch", "Donnerstag", "Freitag", "Samstag"})
            myOnlyThisDayOfWeekField.FriendlyName = "5. Diesen Wochentag aufsuchen (leer = egal)"
            MyBase.Data.Add(myOnlyThisDayOfWeekField)

            myFinishOffsetYearsField = New IntegerField("FinishOffsetYears", False, Integer.MinValue, Integer.MaxValue, 0)
            myFinishOffsetYearsField.FriendlyName = "6. Jahre addieren bzw. abziehen"
            MyBase.Data.Add(myFinishOffsetYearsField)

            myFinishOffsetMonthsField = New IntegerField("FinishOffsetMonths", False, Integer.MinValue, Integer.MaxValue, 0)
            myFinishOffsetMonthsField.FriendlyName = "7. Monate addieren bzw. abziehen"
            MyBase.Data.Add(myFinishOffsetMonthsField)

            myFinishOffsetDaysField = New IntegerField("FinishOffsetDays", False, Integer.MinValue, Integer.MaxValue, 0)
            myFinishOffsetDaysField.FriendlyName = "8. Tage addieren bzw. abziehen"
            MyBase.Data.Add(myFinishOffsetDaysField)

            ' Preloads all eight fields from a stored date calculator; without one, they keep the
            ' values set when they were created.
            Dim calculator As DateRuntimeParameterCalculator = MyBase.GetCalculator(Of DateRuntimeParameterCalculator)()
            If calculator IsNot Nothing Then
                MyBase.Data(myStartOffsetYearsField).Value = calculator.StartOffsetYears
                MyBase.Data(myStartOffsetMonthsField).Value = calculator.StartOffsetMonths
                MyBase.Data(myStartOffsetDaysField).Value = calculator.StartOffsetDays
                MyBase.Data(myStartPointField).Value = calculator.StartPoint
                MyBase.Data(myOnlyThisDayOfWeekField).Value = calculator.OnlyThisDayOfWeek
                MyBase.Data(myFinishOffsetYearsField).Value = calculator.FinishOffsetYears
                MyBase.Data(myFinishOffsetMonthsField).Value = calculator.FinishOffsetMonths
                MyBase.Data(myFinishOffsetDaysField).Value = calculator.FinishOffsetDays
            End If
        End Sub

        ''' <summary>
        ''' The fields are only created in InitializeStep, so these properties and CreateCalculator
        ''' are meaningful only after it has run.
        ''' </summary>
        Private myStartOffsetYearsField As IntegerField
        Public ReadOnly Property StartOffsetYears() As Integer
            Get
                Return Me.FieldValueTyped(Of Integer)(myStartOffsetYearsField, 0)
            End Get
        End Property

        Private myStartOffsetMonthsField As IntegerField
        Public ReadOnly Property StartOffsetMonths() As Integer
            Get
                Return Me.FieldValueTyped(Of Integer)(myStartOffsetMonthsField, 0)
            End Get
        End Property

        Private myStartOffsetDaysField As IntegerField
        Public ReadOnly Property StartOffsetDays() As Integer
            Get
                Return Me.FieldValueTyped(Of Integer)(myStartOffsetDaysField, 0)
            End Get
        End Property

        Private myStartPointField As EnumerationField
        Public ReadOnly Property StartPoint() As DateRuntimeParameterCalculatorStartPoint
            Get
                ' Day is passed as the fallback, matching the no-change start point.
                Return Me.FieldValueTyped(Of DateRuntimeParameterCalculatorStartPoint)(myStartPointField, DateRuntimeParameterCalculatorStartPoint.Day)
            End Get
        End Property

        Private myOnlyThisDayOfWeekField As EnumerationField
        Public ReadOnly Property OnlyThisDayOfWeek() As DayOfWeek?
            Get
                ' Nothing when no weekday is chosen, and CreateCalculator passes that on
                ' unchanged.
                Return Me.FieldValueNullable(Of DayOfWeek)(myOnlyThisDayOfWeekField)
            End Get
        End Property

        Private myFinishOffsetYearsField As IntegerField
        Public ReadOnly Property FinishOffsetYears() As Integer
            Get
                Return Me.FieldValueTyped(Of Integer)(myFinishOffsetYearsField, 0)
            End Get
        End Property

        Private myFinishOffsetMonthsField As IntegerField
        Public ReadOnly Property FinishOffsetMonths() As Integer
            Get
                Return Me.FieldValueTyped(Of Integer)(myFinishOffsetMonthsField, 0)
            End Get
        End Property

        Private myFinishOffsetDaysField As IntegerField
        Public ReadOnly Property FinishOffsetDays() As Integer
            Get
                Return Me.FieldValueTyped(Of Integer)(myFinishOffsetDaysField, 0)
            End Get
        End Property

        ''' <summary>
        ''' Copies all eight properties into a new calculator; the intro step's CompleteCondition
        ''' calls this for each ticked calculate box.
        ''' </summary>
        Public Overrides Function CreateCalculator() As RuntimeParameterCalculatorBase
            Return New DateRuntimeParameterCalculator With {.StartOffsetYears = Me.StartOffsetYears, .StartOffsetMonths = Me.StartOffsetMonths, .StartOffsetDays = Me.StartOffsetDays, .StartPoint = Me.StartPoint, .OnlyThisDayOfWeek = Me.OnlyThisDayOfWeek, .FinishOffsetYears = Me.FinishOffsetYears, .FinishOffsetMonths = Me.FinishOffsetMonths, .FinishOffsetDays = Me.FinishOffsetDays}
        End Function
    End Class

    ''' <summary>
    ''' Computes a number from the current date: one of nine start values plus an offset.
    ''' </summary>
    Public Class AdHocAnalysisRuntimeParameterDefinitionIntegerCalculationStep
        Inherits AdHocAnalysisRuntimeParameterDefinitionCalculationStepBase

        Public Sub New(ByVal condition As ConditionBase, ByVal field As InputField)
            MyBase.New(condition, field)
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.Description = "In den folgenden Schritten können Sie die zu errechnende Zahl definieren:"

            myStartPointField = New EnumerationField("StartPoint", False)
            myStartPointField.FriendlyName = "1. Berechnen"
            ' As in the date step, where keys are enum member names, these keys are spelled like
            ' IntegerRuntimeParameterCalculatorStartPoint members, and StartPoint reads the field
            ' as that enum.
            With myStartPointField.Entries
                .Add("CurrentYear", "Das aktuelle Jahr")
                .Add("CurrentMonth", "Die Nummer des aktuellen Monats")
                .Add("CurrentStartOfQuarterMonth", "Die Nummer des ersten Monats im aktuellen Quartal")
                .Add("CurrentDay", "Der Tag des aktuellen Monats")
                .Add("CurrentYearMonthInYYYYDDFormat", "Jahr und Monat des aktullen Datums in der Form JJJJMM")
                .Add("CurrentDayOfWeekStartingWithSundayAsZero", "Die Nummer des aktuellen Wochentages (0 = Sonntag, 1 = Monag, ...)")
                .Add("CurrentDayOfYear", "Die laufende Nummer des aktuellen Tages im Jahr")
                .Add("DaysInCurrentMonth", "Die Anzahl der Tage im aktuellen Monat")
                .Add("EvenYear", "Das aktuelle Jahr, abgerundet auf die nächstkleinere gerade Zahl")
            End With
            MyBase.Data.Add(myStartPointField)

            myOffsetField = New IntegerField("Offset", True, Integer.MinValue, Integer.MaxValue, 0)
            myOffsetField.FriendlyName = "2. Zahl addieren bzw. subtrahieren"
            MyBase.Data.Add(myOffsetField)

            ' Preloads start point and offset from a stored integer calculator; otherwise reading
            ' them passes CurrentYear and 0 as fallbacks.
            Dim calculator As IntegerRuntimeParameterCalculator = MyBase.GetCalculator(Of IntegerRuntimeParameterCalculator)()
            If calculator IsNot Nothing Then
                MyBase.Data(myStartPointField).Value = calculator.StartPoint
                MyBase.Data(myOffsetField).Value = calculator.Offset
            End If
        End Sub

        Private myStartPointField As EnumerationField
        Public ReadOnly Property StartPoint() As IntegerRuntimeParameterCalculatorStartPoint
            Get
                Return Me.FieldValueTyped(Of IntegerRuntimeParameterCalculatorStartPoint)(myStartPointField, IntegerRuntimeParameterCalculatorStartPoint.CurrentYear)
            End Get
        End Property

        Private myOffsetField As IntegerField
        Public ReadOnly Property Offset() As Integer
            Get
                Return Me.FieldValueTyped(Of Integer)(myOffsetField, 0)
            End Get
        End Property

        ''' <summary>
        ''' Called from the intro step's CompleteCondition after this step has been initialized.
        ''' </summary>
        Public Overrides Function CreateCalculator() As RuntimeParameterCalculatorBase
            Return New IntegerRuntimeParameterCalculator With {.StartPoint = Me.StartPoint, .Offset = Me.Offset}
        End Function
    End Class

    ''' <summary>
    ''' Second completer: asks for the display name under which each queried parameter is requested
    ''' at runtime.
    ''' </summary>
    Public Class AdHocAnalysisRuntimeParameterDefinitionNamesStep
        Inherits FieldValuePairWizardStep
        Implements IAdHocAnalysisRuntimeConditionCompleter

        Private myInputFields As IEnumerable(Of InputField)

        Public Sub New()
            MyBase.New("Names")
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            Me.FriendlyName = "Anzeigenamen festlegen"
            Me.Description = "Bitte geben Sie an, unter welchen Bezeichnungen Sie nach den zu verwendenden Werten der Parameter gefragt werden möchten:"

            ' Taken from the intro step, so only fields whose query box is ticked appear, in input
            ' field order.
            myInputFields = MyBase.Parent.GetFirstStep(Of AdHocAnalysisRuntimeParameterDefinitionWizardIntroStep)().GetInputFieldsToQueryAtRuntime

            ' Stored names are matched by the input field's name.
            For i As Integer = 0 To myInputFields.Count - 1
                Dim inputField As InputField = myInputFields(i)
                Dim previousFriendlyName As String
                Dim previousDefinition As RuntimeParameterDefinition = inputField.Parent.RuntimeParameterDefinitions(inputField.Name)
                If previousDefinition IsNot Nothing Then
                    previousFriendlyName = previousDefinition.FriendlyName
                Else
                    previousFriendlyName = String.Empty
                End If
                ' Fallback order: stored name, then for a PrimaryKeyField the friendly name of
                ' that field's parent, otherwise the input field's own friendly name.
                If previousFriendlyName.Length = 0 Then
                    If TypeOf inputField.Field Is PrimaryKeyField Then
                        previousFriendlyName = inputField.Field.Parent.FriendlyName
                    Else
                        previousFriendlyName = inputField.FriendlyName
                    End If
                End If

                ' One string entry per queried field, in the same order in which the intro step
                ' adds query definitions.
                MyBase.Data.Add(New StringField(inputField.Name, False, 1, Integer.MaxValue) With {.FriendlyName = inputField.FriendlyName}, previousFriendlyName)
            Next

            Me.CanGoForward = True
        End Sub

        Public Overrides Function GetNextStep() As WizardStepBase
            Return New AdHocAnalysisRuntimeParameterDefinitionWizardFinishStep()
        End Function

        ''' <summary>
        ''' Matches by position, not by name: entry i names definition i. This holds only after the
        ''' intro step's CompleteCondition has rebuilt the list with query definitions first; e.g.
        ''' with A and B queried and C only calculated, positions 0 and 1 are A and B, and C at
        ''' position 2 gets no name.
        ''' </summary>
        Public Sub CompleteCondition(ByVal condition As ConditionBase) Implements IAdHocAnalysisRuntimeConditionCompleter.CompleteCondition
            For i As Integer = 0 To Me.Data.Count - 1
                condition.RuntimeParameterDefinitions(i).FriendlyName = DirectCast(Me.Data(i).Value, String)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Adds no fields of its own and only enables finishing.
    ''' </summary>
    Public Class AdHocAnalysisRuntimeParameterDefinitionWizardFinishStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Finish")
            MyBase.FriendlyName = "Fertigstellen"
            MyBase.Description = "Sie haben nun alle notwendigen Angaben gemacht. Wählen Sie 'Fertigstellen', um den Assistenten abzuschließen."
            CanFinish = True
        End Sub
    End Class
End Namespace
