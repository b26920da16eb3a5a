Imports MiraRex.ApplicationCreator.AdHocAnalysis

Namespace Wizards
    ''' <summary>
    ''' Wizard for querying the runtime parameters for an ad-hoc-analysis
    ''' </summary>
    Public Class AdHocAnalysisRuntimeParameterQueryWizard
        Inherits WizardBase

        ''' <param name="runtimeParameterValues">
        ''' The values for the runtime parameters which can be used in the end for query execution
        ''' </param>
        Public Sub New(ByVal runtimeParameterValues As RuntimeParameterValueCollection)
            MyBase.New(New AdHocAnalysisRuntimeParameterQueryStep(runtimeParameterValues))
        End Sub

        Protected Overrides Sub DoWork()
            ' nothing further to do anymore
        End Sub

        Public Overrides ReadOnly Property Title() As String
            Get
                Return "Abfrageparameter"
            End Get
        End Property

        Private Class AdHocAnalysisRuntimeParameterQueryStep
            Inherits AdHocAnalysisRuntimeParameterQueryStepBase

            Public Sub New(ByVal runtimeParameterValues As RuntimeParameterValueCollection)
                MyBase.New(runtimeParameterValues)
                CanFinish = True
            End Sub

        End Class

    End Class
End Namespace
