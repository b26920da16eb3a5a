' A wizard step for one auto-generation parameter whose values are rows of a referenced table; the
' user assembles the list of values a procedure call is repeated with. The parameter is fetched by
' index from DefineAutoGenerationParametersStep when the step initializes, and CommitStep
' validates the list. GetNextStep asks that same step for the step of the next index, so steps
' follow parameter order.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Globalization

Namespace Wizards
' ReSharper disable RedundantNameQualifier
	Partial Public Class ProcedureInvocationDefinitionWizard
		Inherits WizardBase

#Region "Classes"

#Region "LargeReferenceFieldAutoGenerationParameterStep"
		Private Class LargeReferenceFieldAutoGenerationParameterStep
			Inherits AddRemoveLargeReferenceValuesWizardStep
			Implements IAutoGenerationStep

#Region "Fields"
			Private myParameterIndex As Integer
			Private myParameter As ProcedureParameter
			Private myValues As IList(Of Object)
#End Region
#Region "Constructor"
			Friend Sub New(ByVal parameterIndex As Integer, ByVal template As ReferenceField)
				' The index makes the step name unique per parameter, e.g. index 2 gives
				' AutoGenerationParameter2.
				MyBase.New("AutoGenerationParameter" & parameterIndex.ToString(CultureInfo.InvariantCulture), template)
				If parameterIndex < 0 Then Throw New ArgumentOutOfRangeException("parameterIndex", parameterIndex, "parameterIndex must not be negative.")
				myParameterIndex = parameterIndex
			End Sub
#End Region
#Region "Overrides"
			Public Overrides Sub InitializeStep()
				MyBase.InitializeStep()

				myParameter = Me.Parent.GetFirstStep(Of DefineAutoGenerationParametersStep)().AutoGenerationParameters(myParameterIndex)
				FriendlyName = myParameter.FriendlyName
				Description = String.Format("Bitte wählen Sie die Werte des Parameters '{0}', für den Sie den Befehl automatisch wiederholen möchten:", myParameter.FriendlyName)

				CanGoForward = True
			End Sub
			Public Overrides Function CommitStep() As Boolean
				If MyBase.CommitStep() Then
					' Values are stored before validation, so Values holds the latest list even
					' when the commit is refused.
					myValues = CreateValues()
					' Parameter is set in InitializeStep, so this relies on that having run. An
					' empty list is allowed only for a nullable template. A list above the
					' threshold commits only if the user confirms the warning.
					If myValues.Count = 0 AndAlso Not Me.Parameter.Template.IsNullable Then
						DisplayErrorMessage("Dieser Parameter verlangt einen Wert. Fügen Sie bitte mindestens einen Eintrag hinzu.")
						Return False
					ElseIf myValues.Count > ParameterValueCountWarningThreshold Then
						Return QueryWarningMessage(String.Format(CultureInfo.CurrentCulture, "Der Befehl würde für diesen Parameter {0:N0} mal ausgeführt. Ist das Ihre Absicht?", myValues.Count))
					Else
						Return True
					End If
				Else
					Return False
				End If
			End Function
			Public Overrides Function GetNextStep() As WizardStepBase
				Return Parent.GetFirstStep(Of DefineAutoGenerationParametersStep)().GetNextStep(myParameterIndex + 1)
			End Function
			Public Function CreateValues() As IList(Of Object) Implements IAutoGenerationStep.CreateValues
				' Yields one value per Data item, its tag, in Data order.
				Return Data.Select(Function(d) d.Tag).ToList()
			End Function
			Public ReadOnly Property Parameter() As ProcedureParameter Implements IAutoGenerationStep.Parameter
				Get
					Return myParameter
				End Get
			End Property
			Public ReadOnly Property Values() As IList(Of Object) Implements IAutoGenerationStep.Values
				Get
					Return myValues
				End Get
			End Property
#End Region
		End Class
#End Region

#End Region

	End Class
' ReSharper restore RedundantNameQualifier
End Namespace
