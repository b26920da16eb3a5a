' Collects the runtime parameter values of an ad hoc analysis condition through a wizard. The
' wizard opens with an intro step built from the condition. When it runs, every step that
' implements IAdHocAnalysisRuntimeConditionCompleter is given that same condition instance in
' turn.
Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace Wizards

    ''' <summary>
    ''' Provides the methods and constants used by the AdHocAnalysisRuntimeParameterDefinitionWizard.
    ''' </summary>
    Public Class AdHocAnalysisRuntimeParameterDefinitionWizard
        Inherits WizardBase

#Region "Member Variables"

        ''' <summary>
        ''' The one condition shared by the intro step and by every completer step in DoWork.
        ''' </summary>
        Private myCondition As ConditionBase

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Initializes a new instance of the AdHocAnalysisRuntimeParameterDefinitionWizard class.
        ''' </summary>
        Public Sub New(ByVal condition As ConditionBase)
            MyBase.New(New AdHocAnalysisRuntimeParameterDefinitionWizardIntroStep(condition))
            If condition Is Nothing Then Throw New ArgumentNullException("condition")
            myCondition = condition
        End Sub

#End Region

        Protected Overrides Sub DoWork()
            ' Steps that do not implement the completer interface are skipped. Completers run in
            ' the order GetAllSteps returns them.
            For Each completer As IAdHocAnalysisRuntimeConditionCompleter In GetAllSteps(Of IAdHocAnalysisRuntimeConditionCompleter)()
                completer.CompleteCondition(myCondition)
            Next
        End Sub

        Public Overrides ReadOnly Property Title() As String
            Get
                Return "Parameter zur Laufzeit füllen"
            End Get
        End Property

    End Class

End Namespace
