' Records a call of a procedure, with its parameter values, as rows of a procedure invocation
' group, gathering the input through a chain of wizard steps in which each step's GetNextStep
' creates the next. Input parameters whose field type allows it may be varied: the user ticks
' them, and one value step per ticked parameter is created by its index. Later steps read earlier
' ones through Parent.GetFirstStep, so the step order matters. DoWork then, in one transaction,
' ensures the group row and writes one invocation row per combination of the collected value
' lists.
Option Strict On
Option Explicit On 

Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.HintTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.Utilities
Imports MiraRex.Utilities.DatabaseExtensions
Imports MiraRex.Utilities.Collections
Imports System.Globalization

Namespace Wizards

' Given a procedure and the values of the parameters, this wizard will record new
' entries in the procedure invocation table. If any of the parameters allows multiple
' entries, the user is asked to define the exact values that are being recorded.
Partial Public Class ProcedureInvocationDefinitionWizard
    Inherits WizardBase

    ''' <summary>
    ''' Procedure whose parameter list drives every step and DoWork; it is set only in the
    ''' constructor.
    ''' </summary>
    Private myProcedure As Procedure
    ''' <summary>
    ''' Values supplied by the caller and looked up by parameter template; RemainingParametersStep
    ''' uses them as initial field values.
    ''' </summary>
    Private myPrefilledParameterValues As FieldValuePairCollection

    ''' <summary>
    ''' Above this count the steps ask for confirmation instead of accepting silently. It applies
    ''' per parameter and also to the total number of combinations in CommentsStep: 31 values
    ''' trigger the question, 30 do not.
    ''' </summary>
    Private Const ParameterValueCountWarningThreshold As Integer = 30

    ' Spot to store the before in between steps
    Private myGroupId As Guid
    ''' <summary>
    ''' When set, this hint is added to the yes/no choice field of QueryAutoGenerationStep; Nothing
    ''' means that no hint is added.
    ''' </summary>
    Private myEnumerationFieldHint As HintBase

    ' Collection of procedure parameters
    Private Class ParameterCollection
        Inherits MiraRex.Utilities.Collections.UniqueReferenceItemsCollection(Of ProcedureParameter)

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    ' IntroStep, which looks at the parameters of the procedure and which of them
    ' are candidates for auto generation.
    Private Class IntroStep
        Inherits FieldValuePairWizardStep

        ''' <summary>
        ''' Input parameters whose template type can produce a list of values; always a subset of
        ''' myInputParameters, filled in procedure parameter order.
        ''' </summary>
        Private myAutoGenerationCandidates As New ParameterCollection
        ''' <summary>
        ''' Editable Input or InputOutput parameters, excluding arbitrary-restriction ones; later
        ''' steps compare its count against the ticked parameters to decide whether a page for the
        ''' remaining values is needed.
        ''' </summary>
        Private myInputParameters As New ParameterCollection

        Public Sub New()
            MyBase.New("Intro")

            FriendlyName = "Willkommen"

            Description = _
                "Dieser Assistent erlaubt es Ihnen, den aufgerufenen Befehl zur wiederholten " & _
                "Ausführung aufzuzeichnen. Der Befehl und die eingegebenen Parameter werden dazu " & _
                "in einer Befehlsgruppe gespeichert. Sie können beliebig viele Befehle in derselben " & _
                "Befehlsgruppe speichern und automatisch ablaufen lassen." & _
                Environment.NewLine & Environment.NewLine & _
                "Um alle Befehle einer Befehlsgruppe automatisch ablaufen zu lassen, " & _
                "wählen Sie später den Befehl Extras/Befehlsgruppe ausführen, " & _
                "oder rufen Sie Datei/Alle Dateien/Befehlsgruppe auf. Dort können " & _
                "Sie auch Befehle wieder entfernen oder die Reihenfolge der Ausführung ändern." & _
                Environment.NewLine & Environment.NewLine & _
                "Klicken Sie Weiter>, um fortzufahren."

            ' The intro only explains the wizard, so moving forward is allowed at once.
            CanGoForward = True
        End Sub

        ''' <summary>
        ''' Fills both collections in the order of the procedure's parameters. That order carries
        ''' through to DefineAutoGenerationParametersStep and so decides the index each value step
        ''' later receives.
        ''' </summary>
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            ' Steps that do require this step to happen before it do exist at this point.
            ' Hence the required states have to be determined by inspection of the procedure.
            For Each parameter As ProcedureParameter In CType(Parent, ProcedureInvocationDefinitionWizard).Procedure.Parameters
                ' Output and ReturnValue parameters are never offered, since the user gives them
                ' no value here.
                If parameter.Direction = ParameterDirection.Input OrElse _
                    parameter.Direction = ParameterDirection.InputOutput Then

                    ' A parameter must be editable in its template to be asked for at all.
                    If parameter.Template.UserInterface = Field.UserInterfaceOption.Editable AndAlso _
                        Not parameter.IsArbitraryRestrictionInputParameter Then

                        myInputParameters.Add(parameter)

                        ' Decimal, Float and String templates have no dedicated value step;
                        ' DefineAutoGenerationParametersStep sends them to free entry of values.
                        If TypeOf parameter.Template Is EnumerationField OrElse _
                            TypeOf parameter.Template Is ReferenceField OrElse _
                            TypeOf parameter.Template Is BooleanField OrElse _
                            TypeOf parameter.Template Is IntegerField OrElse _
                            TypeOf parameter.Template Is DecimalField OrElse _
                            TypeOf parameter.Template Is FloatField OrElse _
                            TypeOf parameter.Template Is StringField OrElse _
                            ( _
                                TypeOf parameter.Template Is DateTimeField AndAlso _
                                CType(parameter.Template, DateTimeField).Usage = DateTimeField.DateTimeUsage.DateOnly _
                            ) Then

                            ' date ranges and array-based usage require a DateTime parameter to be in DateOnly mode
                            myAutoGenerationCandidates.Add(parameter)
                        End If
                    End If
                End If
            Next
        End Sub

        Public ReadOnly Property AutoGenerationCandidates() As ParameterCollection
            Get
                Return myAutoGenerationCandidates
            End Get
        End Property

        Public ReadOnly Property InputParameters() As ParameterCollection
            Get
                Return myInputParameters
            End Get
        End Property

        ''' <summary>
        ''' With candidates, the user is first asked whether to vary values. Without candidates and
        ''' without any input parameters, the parameter page is skipped and the group is chosen
        ''' directly; otherwise the plain parameter page follows.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            If myAutoGenerationCandidates.Count > 0 Then
                Return New QueryAutoGenerationStep
            ElseIf myInputParameters.Count = 0 Then
                Return New StoreSelectionStep
            Else
                Return New RemainingParametersStep
            End If
        End Function

    End Class

    ' Asks the user if he wants this command invocation to be executed multiple times
    ' and by means of value lists or date ranges.
    Private Class QueryAutoGenerationStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("QueryAutoGeneration")

            FriendlyName = "Mehrfach ausführen?"

            Description = _
                "Sie können für ein oder mehrere Felder angeben, dass der Befehl " & _
                "automatisch je ein Mal pro Wert ausgeführt werden soll. Möchten Sie das?"
        End Sub

        ''' <summary>
        ''' A two-entry enumeration rather than a boolean, so each option shows its own explanatory
        ''' text.
        ''' </summary>
        Private myUseAutoGenerationField As EnumerationField

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            myUseAutoGenerationField = New EnumerationField("UseAutoGeneration", False)
            With myUseAutoGenerationField
                .FriendlyName = "Bitte wählen Sie:"
                ' This entry gets index 0 and is the default, so a user who only clicks forward
                ' records a single invocation.
                .Entries.Add("NoAutoGeneration", "Der Befehl soll nur ein Mal mit bestimmten Parametern gespeichert werden.").SetDefault()
                ' This entry gets index 1, the value UseAutoGeneration compares against.
                .Entries.Add("UseAutoGeneration", "Der Befehl soll mit verschiedenen Werten mehrfach gespeichert werden.")
            End With
            Data.Add(myUseAutoGenerationField)
            CanGoForward = True

            ' The hint is optional and comes from the wizard's EnumerationFieldHint property.
            Dim hint As HintBase = CType(Parent, ProcedureInvocationDefinitionWizard).EnumerationFieldHint
            If Not hint Is Nothing Then
                myUseAutoGenerationField.Hints.Add(hint)
            End If
        End Sub

        Public ReadOnly Property UseAutoGeneration() As Boolean
            Get
                ' The field holds the index of the chosen entry. The default selection yields 0,
                ' which gives False; choosing the second entry yields 1, which gives True.
                Return CType(Me(myUseAutoGenerationField), Integer).Equals(1)
            End Get
        End Property

        ''' <summary>
        ''' Declining auto generation follows the same fallback as IntroStep: the parameter page
        ''' when there are input parameters, otherwise group selection.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            If UseAutoGeneration Then
                Return New DefineAutoGenerationParametersStep
            ElseIf Parent.GetFirstStep(Of IntroStep).InputParameters.Count = 0 Then
                Return New StoreSelectionStep
            Else
                Return New RemainingParametersStep
            End If
        End Function

    End Class

    ' DefineAutoGenerationParametersStep, which asks the user which parameters shall lead
    ' to auto generation and which ones shall not.
    Private Class DefineAutoGenerationParametersStep
        Inherits CheckableStringCollectionWizardStep

        ''' <summary>
        ''' Ticked parameters in candidate order. A parameter's position in this list is the
        ''' parameterIndex its value step receives.
        ''' </summary>
        Private myAutoGenerationParameters As New ParameterCollection

        Public Sub New()
            MyBase.New("DefineAutoGenerationParameters")

            FriendlyName = "Mehrfach ausführen"

            Description = _
                "Aktivieren Sie bitte diejenigen Parameter, für die der Befehl mit " & _
                "verschiedenen Werten mehrfach ausgeführt werden soll. Die Details werden " & _
                "dann in den nächsten Schritten festgelegt."

            CanGoForward = True
        End Sub

        ''' <summary>
        ''' One checkbox per candidate, labelled with the parameter's friendly name.
        ''' </summary>
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            For Each parameter As ProcedureParameter In Parent.GetFirstStep(Of IntroStep).AutoGenerationCandidates
                Data.Add(New ParameterBooleanPair(parameter))
            Next
        End Sub

        ''' <summary>
        ''' The list is cleared before it is rebuilt, so going back and changing the ticks replaces
        ''' the previous choice instead of adding to it.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                myAutoGenerationParameters.Clear()
                For Each pair As ParameterBooleanPair In Data
                    If pair.Checked Then
                        myAutoGenerationParameters.Add(pair.Parameter)
                    End If
                Next
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Checkbox row that keeps a reference to its parameter, so CommitStep maps a tick back to
        ''' the parameter without matching on the label text.
        ''' </summary>
        Private Class ParameterBooleanPair
            Inherits TextBooleanPair

            Private myParameter As ProcedureParameter

            ''' <summary>
            ''' Nothing is rejected before FriendlyName is read for the label.
            ''' </summary>
            Public Sub New(ByVal parameter As ProcedureParameter)
                If parameter Is Nothing Then
                    Throw New ArgumentNullException("parameter")
                End If

                myParameter = parameter
                Me.Text = parameter.FriendlyName
            End Sub

            Public ReadOnly Property Parameter() As ProcedureParameter
                Get
                    Return myParameter
                End Get
            End Property

        End Class

        Public ReadOnly Property AutoGenerationParameters() As ParameterCollection
            Get
                Return myAutoGenerationParameters
            End Get
        End Property

        ''' <summary>
        ''' Router for the chain of per-parameter value steps: each value step calls this with its
        ''' own index plus one, so the steps are created one at a time. With two ticked parameters,
        ''' indexes 0 and 1 yield value steps and index 2 leaves the chain.
        ''' </summary>
        Public Overloads Function GetNextStep(ByVal parameterIndex As Integer) As WizardStepBase
            ' Past the last ticked parameter only the counts are compared. With three input
            ' parameters and one ticked, 3 > 1 leads to RemainingParametersStep; with all three
            ' ticked, group selection follows directly.
            If parameterIndex >= AutoGenerationParameters.Count Then
                If Parent.GetFirstStep(Of IntroStep).InputParameters.Count > _
                    AutoGenerationParameters.Count Then

                    Return New RemainingParametersStep
                Else
                    Return New StoreSelectionStep
                End If
            End If

            Dim parameter As ProcedureParameter = AutoGenerationParameters(parameterIndex)
            ' The template type picks the kind of value step; the order of the TypeOf tests
            ' decides which branch a template takes.
            If TypeOf parameter.Template Is BooleanField Then
                Return New BooleanAutoGenerationParameterStep(parameterIndex)
            ElseIf TypeOf parameter.Template Is EnumerationField Then
                Return New EnumerationAutoGenerationParameterStep(parameterIndex)
            ElseIf TypeOf parameter.Template Is ReferenceField Then
                Dim refField As ReferenceField = CType(parameter.Template, ReferenceField)
                ' Master tables that expect many rows get the large variant, which also receives
                ' the field; the others list every row as a checkbox.
                If refField.MasterTable.ManyRowsExpected Then
                    Return New LargeReferenceFieldAutoGenerationParameterStep(parameterIndex, refField)
                Else
                    Return New SmallReferenceFieldAutoGenerationParameterStep(parameterIndex)
                End If
            ElseIf TypeOf parameter.Template Is IntegerField Then
                Return New IntegerAutoGenerationParameterStep(parameterIndex)
            ElseIf TypeOf parameter.Template Is DateTimeField Then
                Return New DateAutoGenerationParameterStep(parameterIndex)
            Else
                ' Any other candidate type, such as Decimal, Float or String, falls through to
                ' free entry of values.
                Return New EnteredValueAutoGenerationParameterStep(parameterIndex, parameter)
            End If
        End Function

        ''' <summary>
        ''' Candidates are a subset of the input parameters, so with nothing ticked every input
        ''' parameter is still open and the parameter page follows.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            If AutoGenerationParameters.Count = 0 Then
                Return New RemainingParametersStep
            Else
                Return GetNextStep(0)
            End If
        End Function

    End Class

    ' Abstract base class for auto generation parameter steps that specify from and to values
    Private MustInherit Class FromToAutoGenerationParameterStepBase
        Inherits FieldValuePairWizardStep
        Implements IAutoGenerationStep

        ''' <summary>
        ''' Position of this step's parameter in AutoGenerationParameters; it also forms the step
        ''' name and, plus one, selects the next step.
        ''' </summary>
        Private myParameterIndex As Integer
        Private myParameters As ParameterCollection
        Private myParameter As ProcedureParameter
        ''' <summary>
        ''' List built at commit and read by Values; it is Nothing until the step has been
        ''' committed.
        ''' </summary>
        Private myValues As IList(Of Object)

        ''' <summary>
        ''' The name is built with the invariant culture, so index 2 always gives
        ''' "AutoGenerationParameter2". The range check follows the base call because a Visual Basic
        ''' constructor must call MyBase.New first.
        ''' </summary>
        Protected Sub New(ByVal parameterIndex As Integer)
            MyBase.New("AutoGenerationParameter" & parameterIndex.ToString(CultureInfo.InvariantCulture))

            If parameterIndex < 0 Then
                Throw New ArgumentOutOfRangeException("parameterIndex", parameterIndex, "parameterIndex must not be negative.")
            End If

            myParameterIndex = parameterIndex
        End Sub

        ''' <summary>
        ''' The parameter is taken from DefineAutoGenerationParametersStep during initialization, so
        ''' it reflects that step's most recent commit.
        ''' </summary>
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            myParameters = Parent.GetFirstStep(Of DefineAutoGenerationParametersStep).AutoGenerationParameters
            myParameter = myParameters(myParameterIndex)

            FriendlyName = myParameter.FriendlyName
            Description = String.Format("Geben Sie an, für welche Werte des Parameters '{0}' Sie " & _
                "den Befehl automatisch wiederholen möchten:", myParameter.FriendlyName)

            ' Subclasses add fields named "Von" and "Bis"; CommitStep and CreateValues read them
            ' by these names.
            AddDefinitionFields()
            CanGoForward = True
        End Sub

        Protected MustOverride Sub AddDefinitionFields()

        Protected MustOverride Function CreateValues() As IList(Of Object) Implements IAutoGenerationStep.CreateValues

        Public ReadOnly Property Parameter() As ProcedureParameter Implements IAutoGenerationStep.Parameter
            Get
                Return myParameter
            End Get
        End Property

        ''' <summary>
        ''' The base commit is checked first; then the bounds are compared and the value list is
        ''' built. Von 1 and Bis 40 give 40 integers, which exceeds the threshold, so the user's
        ''' answer to the warning becomes the result.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep() Then
                ' From must not be greater than To. When a lot of values
                ' is generated, we want to ask the user if he's really sure.
                If CType(Me("Von"), IComparable).CompareTo(Me("Bis")) > 0 Then
                    DisplayErrorMessage("Von kann nicht größer als Bis sein.")
                    Return False
                Else
                    myValues = Me.CreateValues()
                    If myValues.Count > ParameterValueCountWarningThreshold Then
                        Return QueryWarningMessage( _
                            String.Format(CultureInfo.CurrentCulture, "Der Befehl würde für " & _
                                "diesen Parameter {0:N0} mal ausgeführt. Ist das Ihre Absicht?", _
                                    myValues.Count))
                    Else
                        Return True
                    End If
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Hands control back to the router with the next index, which either creates the next
        ''' value step or leaves the chain.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            Return Parent.GetFirstStep(Of DefineAutoGenerationParametersStep)().GetNextStep( _
                myParameterIndex + 1)
        End Function

        ''' <summary>
        ''' Read by GetAutoGeneration, by CommentsStep when counting combinations and by DoWork when
        ''' generating rows.
        ''' </summary>
        Public ReadOnly Property Values() As IList(Of Object) Implements IAutoGenerationStep.Values
            Get
                Return myValues
            End Get
        End Property

    End Class

    ' Integer step, specifying a range of values from and to.
    Private Class IntegerAutoGenerationParameterStep
        Inherits FromToAutoGenerationParameterStepBase

        Public Sub New(ByVal parameterIndex As Integer)
            MyBase.New(parameterIndex)
        End Sub

        Protected Overrides Sub AddDefinitionFields()
            ' Both bounds are clones of the parameter's template, so they keep its type and rules;
            ' Clone(False) makes them non-nullable, so both must be filled.
            With Me.Data.Add(Parameter.Template.Clone(False)).Field
                .Name = "Von"
                .FriendlyName = "Von"
            End With

            With Me.Data.Add(Parameter.Template.Clone(False)).Field
                .Name = "Bis"
                .FriendlyName = "Bis"
            End With
        End Sub

        ''' <summary>
        ''' Produces an inclusive range: Von 3 and Bis 5 give 3, 4 and 5, and equal bounds give one
        ''' value. CommitStep has already rejected Von greater than Bis, so the list is never empty.
        ''' </summary>
        Protected Overrides Function CreateValues() As IList(Of Object)
            Dim result As New List(Of Object)

            Dim von As Integer = CType(Me("Von"), Integer)
            Dim bis As Integer = CType(Me("Bis"), Integer)
            For value As Integer = von To bis
                result.Add(value)
            Next
            Return result
        End Function

    End Class

    ' DateTime step, specifying a range of values from and to.
    Private Class DateAutoGenerationParameterStep
        Inherits FromToAutoGenerationParameterStepBase

        Public Sub New(ByVal parameterIndex As Integer)
            MyBase.New(parameterIndex)
        End Sub

        Protected Overrides Sub AddDefinitionFields()
            ' Same pair of bounds as the integer step, cloned from the parameter's DateOnly
            ' template.
            With Me.Data.Add(Parameter.Template.Clone(False)).Field
                .Name = "Von"
                .FriendlyName = "Von"
            End With

            With Me.Data.Add(Parameter.Template.Clone(False)).Field
                .Name = "Bis"
                .FriendlyName = "Bis"
            End With
        End Sub

        ''' <summary>
        ''' One value per day, inclusive of both ends: a Von two days before Bis yields three dates.
        ''' The loop adds whole days to Von, so each value keeps Von's time of day.
        ''' </summary>
        Protected Overrides Function CreateValues() As IList(Of Object)
            Dim result As New List(Of Object)

            Dim von As Date = CType(Me("Von"), Date)
            Dim bis As Date = CType(Me("Bis"), Date)
            While von <= bis
                result.Add(von)
                von = von.AddDays(1)
            End While
            Return result
        End Function

    End Class

    ' Abstract base class for auto generation parameter steps without a range of values.
    Private MustInherit Class DiscreteValuesAutoGenerationParameterStepBase
        Inherits CheckableStringCollectionWizardStep
        Implements IAutoGenerationStep

        ''' <summary>
        ''' Same role as in the range base: position in AutoGenerationParameters, part of the step
        ''' name and, plus one, the route to the next step.
        ''' </summary>
        Private myParameterIndex As Integer
        Private myParameters As ParameterCollection
        Private myParameter As ProcedureParameter
        ''' <summary>
        ''' Values built at commit; Nothing until then.
        ''' </summary>
        Private myValues As IList(Of Object)

        Protected Sub New(ByVal parameterIndex As Integer)
            MyBase.New("AutoGenerationParameter" & parameterIndex.ToString(CultureInfo.InvariantCulture))

            If parameterIndex < 0 Then
                Throw New ArgumentOutOfRangeException("parameterIndex", parameterIndex, "parameterIndex must not be negative.")
            End If

            myParameterIndex = parameterIndex
        End Sub

        ''' <summary>
        ''' Resolves the parameter from the latest commit of DefineAutoGenerationParametersStep,
        ''' then lets the subclass add one checkbox per possible value.
        ''' </summary>
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            myParameters = Parent.GetFirstStep(Of DefineAutoGenerationParametersStep).AutoGenerationParameters
            myParameter = myParameters(myParameterIndex)

            FriendlyName = myParameter.FriendlyName
            Description = String.Format("Geben Sie an, für welche Werte des Parameters '{0}' Sie " & _
                "den Befehl automatisch wiederholen möchten:", myParameter.FriendlyName)

            FillEntries()
            CanGoForward = True
        End Sub

        Protected MustOverride Sub FillEntries()

        Protected MustOverride Function CreateValues() As IList(Of Object) Implements IAutoGenerationStep.CreateValues

        Public ReadOnly Property Parameter() As ProcedureParameter Implements IAutoGenerationStep.Parameter
            Get
                Return myParameter
            End Get
        End Property

        ''' <summary>
        ''' Unlike the range steps, an empty selection is possible here. It is refused only for
        ''' non-nullable parameters; for a nullable one an empty list is accepted, and
        ''' GetAutoGeneration then treats the parameter as not generated, so it shows up on
        ''' RemainingParametersStep.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep() Then
                myValues = Me.CreateValues()
                If myValues.Count = 0 AndAlso Not Parameter.Template.IsNullable Then
                    DisplayErrorMessage("Dieser Parameter verlangt einen Wert. " & _
                        "Wählen Sie bitte mindestens einen Eintrag.")
                    Return False
                ElseIf myValues.Count > ParameterValueCountWarningThreshold Then
                    Return QueryWarningMessage( _
                        String.Format(CultureInfo.CurrentCulture, "Der Befehl würde für " & _
                            "diesen Parameter {0:N0} mal ausgeführt. Ist das Ihre Absicht?", _
                                myValues.Count))
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Continues the chain through the router with the next index.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            Return Parent.GetFirstStep(Of DefineAutoGenerationParametersStep)().GetNextStep( _
                myParameterIndex + 1)
        End Function

        Public ReadOnly Property Values() As IList(Of Object) Implements IAutoGenerationStep.Values
            Get
                Return myValues
            End Get
        End Property

    End Class

    ' Enumeration step, showing all possible values of the enumeration and asks the user
    ' to tick those that should be executed automatically.
    Private Class EnumerationAutoGenerationParameterStep
        Inherits DiscreteValuesAutoGenerationParameterStepBase

        Public Sub New(ByVal parameterIndex As Integer)
            MyBase.New(parameterIndex)
        End Sub

        Protected Overrides Sub FillEntries()
            ' Checkboxes follow the order of the entries, so checkbox i corresponds to entry index
            ' i.
            For Each entry As EnumerationField.Entry In CType(Me.Parameter.Template, EnumerationField).Entries
                Data.Add(New TextBooleanPair(entry.FriendlyName))
            Next
        End Sub

        ''' <summary>
        ''' Enumeration values are entry indexes: ticking the first and third entries yields 0 and
        ''' 2.
        ''' </summary>
        Protected Overrides Function CreateValues() As IList(Of Object)
            Dim result As New List(Of Object)
            For i As Integer = 0 To Data.Count - 1
                If Data(i).Checked Then
                    ' enumeration parameters are bound by the index of the selected element,
                    ' not the text.
                    result.Add(i)
                End If
            Next
            Return result
        End Function

    End Class

    ' Boolean parameters are a near degenerate case of enumerations in the auto generation steps.
    Private Class BooleanAutoGenerationParameterStep
        Inherits DiscreteValuesAutoGenerationParameterStepBase

        Public Sub New(ByVal parameterIndex As Integer)
            MyBase.New(parameterIndex)
        End Sub

        Protected Overrides Sub FillEntries()
            Dim template As BooleanField = CType(Parameter.Template, BooleanField)
            ' Position 0 is False and position 1 is True; CreateValues depends on this order.
            Data.Add(New TextBooleanPair(template.FormatValue(False)))
            Data.Add(New TextBooleanPair(template.FormatValue(True)))
        End Sub

        ''' <summary>
        ''' Ticking both boxes yields False then True, so the command is recorded once for each
        ''' value.
        ''' </summary>
        Protected Overrides Function CreateValues() As IList(Of Object)
            Dim result As New List(Of Object)
            If Data(0).Checked Then
                result.Add(False)
            End If
            If Data(1).Checked Then
                result.Add(True)
            End If
            Return result
        End Function

    End Class

    ' Reference parameter step with only a few available values, showing them all in
    ' a ticked list.
    Private Class SmallReferenceFieldAutoGenerationParameterStep
        Inherits DiscreteValuesAutoGenerationParameterStepBase

        Public Sub New(ByVal parameterIndex As Integer)
            MyBase.New(parameterIndex)
        End Sub

        Protected Overrides Sub FillEntries()
            Dim refTable As Table = CType(Parameter.Template, ReferenceField).MasterTable
            ' Each key found becomes a checkbox labelled with its row description; the key itself
            ' stays in the pair.
            Dim keys() As Guid = refTable.FindPrimaryKeys(0, True)
            For Each key As Guid In keys
                Data.Add(New PrimaryKeyBooleanPair(key, refTable.RowDescription(key)))
            Next
        End Sub

        ''' <summary>
        ''' The values are the Guid keys of the ticked rows, not their labels.
        ''' </summary>
        Protected Overrides Function CreateValues() As IList(Of Object)
            Dim result As New List(Of Object)
            For Each pair As PrimaryKeyBooleanPair In Data
                If pair.Checked Then
                    result.Add(pair.Id)
                End If
            Next
            Return result
        End Function

    End Class

    ' Step to create and enter single values by use of the addremovewizardstep.
    Private Class EnteredValueAutoGenerationParameterStep
        Inherits AddRemoveValuesWizardStep
        Implements IAutoGenerationStep

        ''' <summary>
        ''' Position in AutoGenerationParameters, used for the step name and the next index.
        ''' </summary>
        Private myParameterIndex As Integer
        Private myValues As IList(Of Object)

        ''' <summary>
        ''' The template is handed to the base step to create entries; the parameter is stored in
        ''' the backing field of the auto-implemented read-only Parameter property.
        ''' </summary>
        Public Sub New(ByVal parameterIndex As Integer, ByVal parameter As ProcedureParameter)
            MyBase.New("AutoGenerationParameter" & parameterIndex.ToString(CultureInfo.InvariantCulture), _
                parameter.Template)

            myParameterIndex = parameterIndex
            _Parameter = parameter
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            FriendlyName = Parameter.FriendlyName
            Description = String.Format("Bitte wählen Sie die Werte des " & _
                "Parameters '{0}', für den Sie den Befehl automatisch wiederholen " & _
                "möchten:", Template.FriendlyName)

            CanGoForward = True
        End Sub

        ''' <summary>
        ''' Values are the Tag of each entered pair, in entry order; myValues is set as well, so
        ''' Values is current right after the call.
        ''' </summary>
        Protected Function CreateValues() As IList(Of Object)
            myValues = New List(Of Object)(From pair In Data Select pair.Tag)
            Return Values
        End Function

        ''' <summary>
        ''' Implements IAutoGenerationStep.CreateValues by delegating to the protected CreateValues.
        ''' </summary>
        Private Function CreateValues2() As IList(Of Object) Implements IAutoGenerationStep.CreateValues
            Return Me.CreateValues()
        End Function

        ''' <summary>
        ''' Same rules as the checkbox steps: an empty list is refused only for non-nullable
        ''' parameters, and more than the threshold needs confirmation.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep() Then
                myValues = Me.CreateValues()
                If myValues.Count = 0 AndAlso Not Parameter.Template.IsNullable Then
                    DisplayErrorMessage("Dieser Parameter verlangt einen Wert. Fügen Sie " & _
                        "bitte mindestens einen Eintrag hinzu.")
                    Return False
                ElseIf myValues.Count > ParameterValueCountWarningThreshold Then
                    Return QueryWarningMessage( _
                        String.Format(CultureInfo.CurrentCulture, "Der Befehl würde für " & _
                            "diesen Parameter {0:N0} mal ausgeführt. Ist das Ihre Absicht?", _
                                myValues.Count))
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        Public ReadOnly Property Values() As IList(Of Object) Implements IAutoGenerationStep.Values
            Get
                Return myValues
            End Get
        End Property

        ''' <summary>
        ''' Auto-implemented and assigned once in the constructor through its backing field.
        ''' </summary>
        Public ReadOnly Property Parameter() As ProcedureParameter Implements IAutoGenerationStep.Parameter

        ''' <summary>
        ''' Continues the chain through the router with the next index.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            Return Parent.GetFirstStep(Of DefineAutoGenerationParametersStep)().GetNextStep( _
                myParameterIndex + 1)
        End Function

    End Class

    ' Step to ask the user for the remaining parameter values not yet set.
    ' May be skipped if all parameters are set.
    Private Class RemainingParametersStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("RemainingParameters")
            CanGoForward = True
        End Sub

        ''' <summary>
        ''' Keyed by the parameter object itself, so the default property finds the pair of any
        ''' parameter shown on this page.
        ''' </summary>
        Private myPairsByParameter As New Dictionary(Of ProcedureParameter, FieldValuePair)

        ''' <summary>
        ''' Builds one field per input parameter that no committed value step covers; the others
        ''' keep their generated values.
        ''' </summary>
        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()
            ' List all parameters that are not part of the auto generation
            Dim anyRemaining As Boolean
            For Each parameter As ProcedureParameter In Parent.GetFirstStep(Of IntroStep).InputParameters
                ' safeguard in case of exceptional, non-obvious but possible input and output combinations
                If Not parameter.IsArbitraryRestrictionInputParameter AndAlso _
                    Not (TypeOf (parameter.Template) Is ReportParameterDescriptionField) AndAlso _
                    CType(Parent, ProcedureInvocationDefinitionWizard).GetAutoGeneration(parameter) Is Nothing Then

                    ' Nullable ones must remain so, but non-nullables must take in values, we especially want to force these users
                    ' For all of these, grab their possible grouping hints
                    Dim field As Field = parameter.Template.Clone(parameter.Template.IsNullable)
                    ' Only the first FieldGroupingHint of the parameter is carried over to the
                    ' cloned field.
                    Dim groupingHint As FieldGroupingHint = parameter.Hints.FindFirst(Of FieldGroupingHint)()
                    If Not groupingHint Is Nothing Then
                        field.Hints.Add(groupingHint)
                    End If

                    ' The initial value comes from the caller's prefilled values, looked up by the
                    ' parameter's template; the label is then set to the parameter's friendly
                    ' name.
                    Dim pair As FieldValuePair = Data.Add(field, CType(Parent, ProcedureInvocationDefinitionWizard).PrefilledParameterValues(parameter.Template).Value)
                    pair.Field.FriendlyName = parameter.FriendlyName

                    ' Dictionary.Add throws on a key already present.
                    myPairsByParameter.Add(parameter, pair)
                Else
                    ' Set when an input parameter is left off this page, which switches the
                    ' heading to the wording for remaining parameters.
                    anyRemaining = True
                End If
            Next

            If anyRemaining Then
                FriendlyName = "Restliche Parameter"
                Description = "Bitte geben Sie für die restlichen Parameter die gewünschten Werte an."
            Else
                FriendlyName = "Parameter"
                Description = "Bitte geben Sie für die gewünschten Parameterwerte an."
            End If
        End Sub

        ''' <summary>
        ''' Returns DBNull for any parameter without a pair here, which covers generated parameters
        ''' and every non-input parameter; DoWork relies on this to give each procedure parameter a
        ''' starting value.
        ''' </summary>
        Default Public ReadOnly Property ParamterValue(ByVal para As ProcedureParameter) As Object
            Get
                If myPairsByParameter.ContainsKey(para) Then
                    Return myPairsByParameter(para).Value
                Else
                    Return System.DBNull.Value
                End If
            End Get
        End Property

        ''' <summary>
        ''' Group selection always follows.
        ''' </summary>
        Public Overrides Function GetNextStep() As WizardStepBase
            Return New StoreSelectionStep
        End Function

    End Class

    Private Class StoreSelectionStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("GroupSelection")
            FriendlyName = "Wo soll gespeichert werden?"
            Description = "Bitte geben Sie an, unter welcher Befehlsgruppe dieser Befehl gespeichert werden soll:"
            CanGoForward = True
        End Sub

        ''' <summary>
        ''' The current user's groups sorted by caption; a row's position equals the entry index in
        ''' myExistingGroupField, which CommitStep uses to read ID and caption back.
        ''' </summary>
        Private myQueryResult As System.Data.DataTable

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            ' Determine what command groups are available
            Dim groupTable As ProcedureInvocationGroupTable = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable
            ' The aliases "ID" and "Caption" are the column names later read from the result rows.
            Dim queryDef As New QueryDefinition(groupTable, False)
            With queryDef.Root.FieldInfos
                With .Add(groupTable.PrimaryKeyField)
                    .DisplayValue = True
                    .AliasName = "ID"
                End With

                With .Add(groupTable.CaptionField)
                    .DisplayValue = True
                    .AliasName = "Caption"
                    .SortDirection = FieldInfo.SortDirectionType.Ascending
                End With

                ' only show those I'm the creator of.
                .Add(groupTable.CreationUserField).Conditions.Add( _
                    New EqualsCondition(SystemUserNameField.GetCurrentUserName))
            End With

            ' Loaded at each initialization, so groups created meanwhile appear when the step is
            ' shown again.
            myQueryResult = queryDef.LoadData()

            ' if there are no new groups there is no need to been able to select none
            ' and give it a name
            myNewGroupCaptionField = CType(groupTable.CaptionField.Clone(False), StringField)
            myNewGroupCaptionField.FriendlyName = "In einer neuen Befehlsgruppe mit diesem Namen"
            Data.Add(myNewGroupCaptionField)

            If myQueryResult.Rows.Count > 0 Then
                ' If there are, a new name is optional
                myNewGroupCaptionField.IsNullable = True

                ' and a choice between the existing ones.
                myExistingGroupField = New EnumerationField("ExistingGroup", True)
                With myExistingGroupField
                    .FriendlyName = "In dieser bestehenden Befehlsgruppe"
                    For Each row As DataRow In myQueryResult.Rows
                        ' Entry names are only a counter; CommitStep uses the entry index, not the
                        ' name, to find the row.
                        .Entries.Add("Item" & .Entries.Count.ToString(CultureInfo.InvariantCulture), CStr(row("Caption")))
                    Next
                End With
                Data.Add(myExistingGroupField)
                ' Overwriting is offered only when existing groups are listed.
                myOverwriteExistingGroupField = New BooleanField("OverwriteExistingGroup")
                myOverwriteExistingGroupField.FriendlyName = "Löschen und neu erstellen"
                Data.Add(myOverwriteExistingGroupField)

            End If
        End Sub

        ''' <summary>
        ''' Compares the typed caption with the captions of existing groups using ordinary string
        ''' equality; with no listed groups the result is False.
        ''' </summary>
        Private Function NewGroupExistsAlready() As Boolean
            If Not (myExistingGroupField Is Nothing OrElse IsDBNull(myNewGroupCaptionField)) Then
                Dim caption As String = CStr(Me(myNewGroupCaptionField))
                For Each Entry As EnumerationField.Entry In myExistingGroupField.Entries
                    If Entry.FriendlyName = caption Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' With listed groups exactly one of the two choices must be set: both empty or both filled
        ''' give equal IsDBNull results and an error, and the existing choice is cleared. Then a
        ''' duplicate caption is refused, overwriting needs confirmation, and finally the group ID
        ''' and caption are stored.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                If Not (myExistingGroupField Is Nothing) AndAlso IsDBNull(myExistingGroupField) = IsDBNull(myNewGroupCaptionField) Then
                    Me.DisplayErrorMessage( _
                        "Sie müssen bitte entweder eine existierende Befehlsgruppe auswählen oder eine neue Bezeichnung eingeben.")
                    Me(myExistingGroupField) = System.DBNull.Value
                    Return False

                ElseIf NewGroupExistsAlready() Then
                    DisplayErrorMessage("Der Name der neuen Befehlsgruppe wird bereits verwendet. Bitte geben Sie einen anderen Namen an oder geben Sie nur die bereits existierende Befehlsgruppe an.")
                    Return False
                ElseIf ExistsAndIsTrue("OverwriteExistingGroup") AndAlso _
                    Not QueryWarningMessage("Sämtliche in der existierenden Befehlsgruppe bereits bestehenden Befehle werden gelöscht und durch die mit diesem Assistenten definierten Befehle ersetzt. Fortfahren?") Then

                    Return False
                Else
                    ' Guid.Empty stands for no existing group; OverwriteExistingGroup,
                    ' CommentsStep and EnsureGroup test for it.
                    If myExistingGroupField Is Nothing OrElse IsDBNull(myExistingGroupField) Then
                        myExistingGroupId = Guid.Empty
                    Else
                        ' The enumeration value is the entry index, used as the row position in
                        ' myQueryResult.
                        myExistingGroupId = CType(myQueryResult.Rows(CInt(Me(myExistingGroupField)))("ID"), Guid)
                    End If

                    ' Without a new caption the caption is taken from the chosen existing row.
                    If IsDBNull(myNewGroupCaptionField) Then
                        myGroupCaption = CStr(myQueryResult.Rows(CInt(Me(myExistingGroupField)))("Caption"))
                    Else
                        myGroupCaption = CStr(Me(myNewGroupCaptionField))
                    End If
                    Return True
                End If

            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Guid.Empty unless an existing group was chosen at the last commit.
        ''' </summary>
        Private myExistingGroupId As Guid
        Private myOverwriteExistingGroupField As BooleanField
        Private myNewGroupCaptionField As StringField
        Private myExistingGroupField As EnumerationField
        ''' <summary>
        ''' Empty until a successful commit.
        ''' </summary>
        Private myGroupCaption As String = String.Empty

        Public ReadOnly Property ExistingGroupId() As Guid
            Get
                Return myExistingGroupId
            End Get
        End Property

        ''' <summary>
        ''' Overwriting counts only when an existing group was chosen, so ticking it together with a
        ''' new name alone has no effect.
        ''' </summary>
        Public ReadOnly Property OverwriteExistingGroup() As Boolean
            Get
                Return ExistsAndIsTrue(myOverwriteExistingGroupField) AndAlso _
                    Not Me.ExistingGroupId.Equals(Guid.Empty)
            End Get
        End Property

        ''' <summary>
        ''' True whenever a new caption was typed; EnsureGroup then creates a new row.
        ''' </summary>
        Public ReadOnly Property CreateNewGroup() As Boolean
            Get
                Return Not IsDBNull(myNewGroupCaptionField)
            End Get
        End Property

        Public ReadOnly Property GroupCaption() As String
            Get
                Return myGroupCaption
            End Get
        End Property

        Public Overrides Function GetNextStep() As WizardStepBase
            Return New CommentsStep
        End Function

    End Class

    ' Comments step to enter a description of the new procedure invocation group
    Private Class CommentsStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Comments")
            FriendlyName = "Bemerkungen"
            Description = "Wenn Sie möchten, können Sie Bemerkungen zu der Befehlsgruppe erfassen."
            CanGoForward = True
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            ' Clone(True) keeps the comment optional.
            myCommentsField = CType(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable.CommentsField.Clone(True), StringField)
            Data.Add(myCommentsField)

            ' For an existing group its stored comment is shown, so finishing without edits keeps
            ' it unchanged.
            Dim storeSelectionStep As StoreSelectionStep = Parent.GetFirstStep(Of StoreSelectionStep)()
            If Not storeSelectionStep.ExistingGroupId.Equals(Guid.Empty) Then
                Dim accessor As New DataAccessor(DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable)
                Dim row As DataRow = accessor.FindRow(storeSelectionStep.ExistingGroupId)
                If Not row Is Nothing Then
                    Me(myCommentsField) = row(myCommentsField.Name)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Multiplies the value counts of all value steps; the product is the number of rows DoWork
        ''' writes. Three enumeration values and 12 integers give 36 combinations, above the
        ''' threshold, so the user must confirm. Steps with no values act as a factor of 1, matching
        ''' GetAutoGeneration.
        ''' </summary>
        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep Then
                Dim singleValueCount As Integer = 1
                Dim overflow As Boolean
                For Each step1 As WizardStepBase In Parent.Steps
                    Dim autoGenerationStep As IAutoGenerationStep = TryCast(step1, IAutoGenerationStep)
                    If Not autoGenerationStep Is Nothing Then
                        If autoGenerationStep.Values.Count > 0 Then
                            Try
                                ' Integer multiplication checks for overflow by default in Visual
                                ' Basic, so an overflowing product raises OverflowException and
                                ' ends up as the error message below.
                                singleValueCount *= autoGenerationStep.Values.Count
                            Catch ex As OverflowException
                                singleValueCount = -1
                                Exit For
                            End Try
                        End If
                    End If
                Next
                If singleValueCount < 0 Then
                    DisplayErrorMessage("Insgesamt haben Sie zu viele Kombinationen von Parameterwerten gewählt.")
                    Return False
                ElseIf singleValueCount > ParameterValueCountWarningThreshold Then
                    Return QueryWarningMessage(
                        String.Format(CultureInfo.CurrentCulture, "Insgesamt wird der Befehl für {0:N0} Kombinationen von Parameterwerten ausgeführt. Fortfahren?",
                            singleValueCount))
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        Private myCommentsField As StringField

        ''' <summary>
        ''' Returns an empty string instead of DBNull; EnsureGroup tests its length.
        ''' </summary>
        Public ReadOnly Property Comment() As String
            Get
                If IsDBNull(myCommentsField) Then
                    Return String.Empty
                Else
                    Return CStr(Me(myCommentsField))
                End If
            End Get
        End Property

        Public Overrides Function GetNextStep() As WizardStepBase
            Return New FinishStep
        End Function

    End Class

    ' FinishStep, which asks to confirm and optionally to navigate to the invocation group immediately.
    Private Class FinishStep
        Inherits FieldValuePairWizardStep

        Public Sub New()
            MyBase.New("Finish")

            FriendlyName = "Fertigstellen"

            Description = _
                "Der Assistent hat nun alle benötigten Informationen. Klicken Sie auf " & _
                "Fertigstellen, um den Befehl wie angegeben zur automatischen Ausführung " & _
                "zu speichern." & _
                Environment.NewLine & Environment.NewLine & _
                "Mit den Befehlen Extras/Befehlsgruppe ausführen oder Datei/Alle Dateien/Befehlsgruppe " & _
                "können Sie die Ausführung steuern und starten."
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            ' Read through the wizard's GoToInvocationGroup property after finishing.
            myGoToInvocationGroup = New BooleanField("GoToInvocationGroup")
            myGoToInvocationGroup.FriendlyName = "Ich möchte danach direkt die Befehlsgruppe sehen oder starten"
            Data.Add(myGoToInvocationGroup)

            ' This is the only step that enables finishing.
            CanFinish = True
        End Sub

        Public Overrides Function CommitStep() As Boolean
            ' The cache is flushed on every commit attempt, before the base commit decides the
            ' result.
            ReferenceDataCache.Flush()
            Return MyBase.CommitStep
        End Function

        Private myGoToInvocationGroup As BooleanField

        Public ReadOnly Property GoToInvocationGroup() As Boolean
            Get
                Return Me.IsTrue(myGoToInvocationGroup)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Finds the value step for a parameter by object identity. A step with an empty value list
    ''' counts as no auto generation, so such a parameter is asked for on RemainingParametersStep
    ''' and left out of the row generation.
    ''' </summary>
    Public Function GetAutoGeneration(ByVal parameter As ProcedureParameter) As IAutoGenerationStep
        If parameter Is Nothing Then
            Throw New ArgumentNullException("parameter")
        End If

        For Each step1 As WizardStepBase In Me.Steps
            Dim autoGenerationStep As IAutoGenerationStep = TryCast(step1, IAutoGenerationStep)
            If Not autoGenerationStep Is Nothing Then
                If autoGenerationStep.Parameter Is parameter Then
                    If autoGenerationStep.Values.Count = 0 Then
                        Return Nothing
                    Else
                        Return autoGenerationStep
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function

    ' Ensures that the group exists according to the options chosen by the user.
    Private Function EnsureGroup(ByVal transaction As IDbTransaction) As Guid
        ' at this point ProcedureInvocationGroup has been defined.
        Dim storeSelectionStep As StoreSelectionStep = Me.GetFirstStep(Of StoreSelectionStep)()
        ' Both steps are taken as already committed; their results decide which group row is
        ' written.
        Dim commentsStep As CommentsStep = Me.GetFirstStep(Of CommentsStep)()

        Dim groupTable As ProcedureInvocationGroupTable = _
            DefaultObjects.ApplicationDescription.Database.ProcedureInvocationGroupTable

        Dim accessor As New DataAccessor(groupTable)
        ' When overwriting, the old group row is deleted, and the branch below then creates a new
        ' row with the chosen caption, so the returned ID is the new row's, not ExistingGroupId.
        If storeSelectionStep.OverwriteExistingGroup Then
            Dim existingGroup As DataRow = accessor.FindRow(transaction, storeSelectionStep.ExistingGroupId)
            If Not existingGroup Is Nothing Then
                ' Only the group is deleted, the invocation records are left as they are.
                existingGroup.Delete()
                accessor.SaveData(transaction, True)
            End If
        End If

        ' Covers both a typed new caption and an overwrite; either path adds a new row with the
        ' caption and, if given, the comment.
        If storeSelectionStep.CreateNewGroup Or _
            storeSelectionStep.OverwriteExistingGroup Then

            ' New group, new comments
            Dim newGroup As DataRow = accessor.AddNewRow
            With newGroup
                .Item(groupTable.CaptionField.Name) = storeSelectionStep.GroupCaption
                ' An empty comment leaves the column of the new row unset.
                If commentsStep.Comment.Length > 0 Then
                    .Item(groupTable.CommentsField.Name) = commentsStep.Comment
                End If
            End With
            accessor.SaveData(transaction, True)
            ' The ID is read from the row after SaveData within the same transaction.
            Return CType(newGroup("ID"), Guid)

        Else
            ' Only ensure that the current comments are written into the existing group, if any.
            Dim existingGroup As DataRow = accessor.FindRow(transaction, storeSelectionStep.ExistingGroupId)
            If Not existingGroup Is Nothing Then
                ' An empty comment clears the stored one to DBNull rather than keeping the old
                ' text.
                If commentsStep.Comment.Length = 0 Then
                    existingGroup.Item(groupTable.CommentsField.Name) = DBNull.Value
                Else
                    existingGroup.Item(groupTable.CommentsField.Name) = commentsStep.Comment
                End If
                accessor.SaveData(transaction, True)
            End If
            ' The existing ID is returned even when no row was found for it.
            Return storeSelectionStep.ExistingGroupId
        End If
    End Function

    ''' <summary>
    ''' Builds the Cartesian product recursively: depth stepIndex sets one parameter and recurses,
    ''' and past the last step one row is added. Steps with values {1,2} and {x,y,z} give six rows
    ''' ordered (1,x), (1,y), (1,z), (2,x) and so on; with no steps exactly one row is written.
    ''' </summary>
    Private Sub GenerateAutoValues(ByVal transaction As IDbTransaction, ByVal groupId As Guid, ByVal accessor As DataAccessor, ByVal table As ProcedureInvocationTable, ByVal autoGenerationSteps As List(Of IAutoGenerationStep), ByVal typedValue As ProcedureInvocationInfo, ByVal stepIndex As Integer)
        If stepIndex >= autoGenerationSteps.Count Then
            ' Create and add a record
            Dim newRow As DataRow = accessor.NewRow
            With newRow
                .Item(table.ProcedureInvocationGroupField.Name) = groupId
                ' Rows.Count at this moment includes the group's loaded rows and rows added
                ' earlier in this run, so with four existing rows the new ones are numbered 4, 5
                ' and so on.
                .Item(table.RowSequenceField.Name) = accessor.FirstTable.Rows.Count
                ' The shared typedValue is serialized at each leaf, capturing the parameter values
                ' set along the current path.
                .Item(table.ProcedureInvocationInfoField.Name) = table.ProcedureInvocationInfoField.Serialize(typedValue)
            End With
            ' Business rules run on the row before it joins the table.
            accessor.CallFieldBasedBusinessRules(newRow, transaction)
            accessor.AddRow(newRow)
        Else
            Dim step1 As IAutoGenerationStep = autoGenerationSteps(stepIndex)
            For Each value As Object In step1.Values
                ' Replaces the starting value for this parameter, which is DBNull for generated
                ' parameters; deeper levels then set the remaining ones.
                typedValue.ParameterValues(step1.Parameter.Name).Value = value
                GenerateAutoValues(transaction, groupId, accessor, table, autoGenerationSteps, typedValue, stepIndex + 1)
            Next
        End If
    End Sub

    ' Generate the procedure invocation table entries.
    Protected Overrides Sub DoWork()
        ' All group and invocation writes run on one connection and one transaction; leaving the
        ' Using blocks before Commit disposes the transaction uncommitted.
        Using connection As IDbConnection = DefaultObjects.DBFactory.CreateConnection
            connection.Open()

            ' First ensure that the group exists.
            Using transaction As IDbTransaction = connection.BeginTransaction
                ' GroupId exposes this value after finishing.
                myGroupId = EnsureGroup(transaction)

                ' Prepare for writing commands into the invocation table
                Dim table As ProcedureInvocationTable = DefaultObjects.ApplicationDescription.Database.ProcedureInvocationTable
                Dim accessor As New DataAccessor(DefaultObjects.DBFactory, table.EditView, table.ProcedureInvocationGroupField)
                ' Only rows of the target group are loaded, inside the same transaction, so a
                ' group created just before is visible and row numbering continues after its
                ' existing rows.
                accessor.LoadData(transaction, False, myGroupId)

                ' Go through all parameters in the steps. Record all those that are defined by means of auto generation.
                Dim autoGenerationSteps As New List(Of IAutoGenerationStep)
                ' Value steps are collected in procedure parameter order, so the first generated
                ' parameter varies slowest in the generated rows.
                For Each parameter As ProcedureParameter In Me.Procedure.Parameters
                    Dim autoGenerationStep As IAutoGenerationStep = GetAutoGeneration(parameter)
                    If Not autoGenerationStep Is Nothing Then
                        autoGenerationSteps.Add(autoGenerationStep)
                    End If
                Next

                ' Find the remaining step, if present, to find values of the un-generated parameters.
                Dim remainingStep As RemainingParametersStep = Me.GetFirstStep(Of RemainingParametersStep)

                ' One info object is reused for all rows; GenerateAutoValues changes its values
                ' before each row is serialized.
                Dim value As New ProcedureInvocationInfo
                value.ProcedureName = Me.Procedure.Name

                ' Parameters that are not a part of the auto generation. Consider them with what's in the
                ' remaining parameter steps, if present.
                For Each autoGeneratedParameter As ProcedureParameter In Me.Procedure.Parameters
                    ' Without the parameter page, every parameter starts as DBNull, and generated
                    ' values overwrite theirs later.
                    If remainingStep Is Nothing Then
                        value.ParameterValues.Add(autoGeneratedParameter.Name, DBNull.Value)
                    Else
                        ' Every parameter of the procedure gets an entry, so GenerateAutoValues
                        ' can address each generated one by name.
                        value.ParameterValues.Add(autoGeneratedParameter.Name, _
                            remainingStep(autoGeneratedParameter))
                    End If
                Next

                GenerateAutoValues(transaction, myGroupId, accessor, table, autoGenerationSteps, value, 0)
                ' All new rows are saved with a single call after generation.
                accessor.SaveData(transaction, True)

                transaction.Commit()
            End Using
        End Using
    End Sub

    Public Sub New(ByVal procedure As Procedure, ByVal prefilledParameterValues As FieldValuePairCollection)
        ' IntroStep is the first step; the null checks follow the base call because MyBase.New
        ' must come first.
        MyBase.New(New IntroStep)

        If procedure Is Nothing Then
            Throw New ArgumentNullException("procedure")
        End If

        If prefilledParameterValues Is Nothing Then
            Throw New ArgumentNullException("preFilledParameterValues")
        End If

        myProcedure = procedure
        myPrefilledParameterValues = prefilledParameterValues
    End Sub

    Public ReadOnly Property Procedure() As Procedure
        Get
            Return myProcedure
        End Get
    End Property

    Public ReadOnly Property PrefilledParameterValues() As FieldValuePairCollection
        Get
            Return myPrefilledParameterValues
        End Get
    End Property

    ''' <summary>
    ''' Guid.Empty until DoWork has run.
    ''' </summary>
    Public ReadOnly Property GroupId() As Guid
        Get
            Return myGroupId
        End Get
    End Property

    ''' <summary>
    ''' Depends on FinishStep having been created, which happens when the user reaches the last
    ''' page.
    ''' </summary>
    Public ReadOnly Property GoToInvocationGroup() As Boolean
        Get
            Return Me.GetFirstStep(Of FinishStep)().GoToInvocationGroup
        End Get
    End Property

    Public Overrides ReadOnly Property Title() As String
        Get
            Return "Befehl aufzeichnen"
        End Get
    End Property

    ''' <summary>
    ''' Must be set before QueryAutoGenerationStep initializes for the hint to be added to its
    ''' choice.
    ''' </summary>
    Public Property EnumerationFieldHint() As HintBase
        Get
            Return myEnumerationFieldHint
        End Get
        Set(ByVal Value As HintBase)
            myEnumerationFieldHint = Value
        End Set
    End Property

End Class

End Namespace
