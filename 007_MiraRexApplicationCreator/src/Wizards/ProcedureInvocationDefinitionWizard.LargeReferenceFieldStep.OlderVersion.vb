' Provides one wizard step per large reference parameter used for automatic command repetition.
' Each step is named by its parameter index and reads its parameter from the wizard's
' DefineAutoGenerationParametersStep. It collects the values entered, keeps them as Values when
' the step is committed, and asks that same step for the next step, so the parameters are walked
' in index order.
Namespace Wizards
    Partial Public Class ProcedureInvocationDefinitionWizard
        Inherits WizardBase

        Partial Private Class LargeReferenceFieldAutoGenerationParameterStep
            Inherits AddRemoveLargeReferenceValuesWizardStep
            Implements IAutoGenerationStep

            Friend Sub New(ByVal parameterIndex As Integer, ByVal template As ReferenceField)
                ' The index is part of the step name, so each parameter step gets a distinct name
                ' such as AutoGenerationParameter0 or AutoGenerationParameter1.
                MyBase.New("AutoGenerationParameter" & parameterIndex.ToString(Globalization.CultureInfo.InvariantCulture), template)
                If parameterIndex < 0 Then
                    Throw New ArgumentOutOfRangeException("parameterIndex", parameterIndex, "parameterIndex must not be negative.")
                End If
                myParameterIndex = parameterIndex
            End Sub

            Public Overrides Sub InitializeStep()
                MyBase.InitializeStep()

                ' The parameter is looked up when the step is initialized, so
                ' DefineAutoGenerationParametersStep must already exist in this wizard.
                myParameter = Me.Parent.GetFirstStep(Of DefineAutoGenerationParametersStep)().AutoGenerationParameters(myParameterIndex)
                Me.FriendlyName = myParameter.FriendlyName
                Me.Description = String.Format( _
                            "Bitte wählen Sie die Werte des Parameters '{0}', für den Sie den Befehl automatisch wiederholen möchten:", Me.Parameter.FriendlyName)
                Me.CanGoForward = True
            End Sub

            Public Overrides Function CommitStep() As Boolean
                If MyBase.CommitStep() Then
                    ' Values is set only here, after the base commit succeeds, and it holds the
                    ' snapshot that was validated.
                    myValues = Me.CreateValues()
                    ' An empty list is allowed only for a nullable parameter, since the command
                    ' would otherwise run without a value.
                    If myValues.Count = 0 AndAlso Not Me.Parameter.Template.IsNullable Then
                        Me.DisplayErrorMessage("Dieser Parameter verlangt einen Wert. Fügen Sie bitte mindestens einen Eintrag hinzu.")
                        Return False
                    ElseIf myValues.Count > ParameterValueCountWarningThreshold Then
                        Return Me.QueryWarningMessage( _
                                   String.Format(Globalization.CultureInfo.CurrentCulture, _
                                   "Der Befehl würde für diesen Parameter {0:N0} mal ausgeführt. Ist das Ihre Absicht?", myValues.Count))
                    Else
                        Return True
                    End If
                Else
                    Return False
                End If
            End Function

            Public Overrides Function GetNextStep() As WizardStepBase
                ' Passing the next index lets the parameter step continue with the following
                ' parameter, or with whatever comes after the last one.
                Return Me.Parent.GetFirstStep(Of DefineAutoGenerationParametersStep)().GetNextStep(myParameterIndex + 1)
            End Function

            Public Function CreateValues() As IList(Of Object)
                ' Each entry's Tag is taken as the parameter value, in the order the entries
                ' appear in the list.
                Return (From d In Me.Data Select d.Tag).ToList()
            End Function

            ReadOnly Property Parameter As ProcedureParameter Implements IAutoGenerationStep.Parameter
                <DebuggerStepThrough()> Get
                    Return myParameter
                End Get
            End Property

            ReadOnly Property Values As IList(Of Object) Implements IAutoGenerationStep.Values
                <DebuggerStepThrough()> Get
                    Return myValues
                End Get
            End Property
        End Class

    End Class
End Namespace
