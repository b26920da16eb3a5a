' Asks the user for a value for each runtime parameter of a query and writes the confirmed values
' back. InitializeStep turns every RuntimeParameterValue into one editable field/value pair, and
' CommitStep copies the edited values back by position once the base commit succeeds.
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards
    Public MustInherit Class AdHocAnalysisRuntimeParameterQueryStepBase
        Inherits FieldValuePairWizardStep

        Private myRuntimeParameterValues As RuntimeParameterValueCollection

        Protected Sub New(ByVal runtimeParameterValues As RuntimeParameterValueCollection)
            MyBase.New("Query")
            ' An empty collection is rejected like a null one, so the page always has at least one
            ' field.
            If runtimeParameterValues Is Nothing OrElse runtimeParameterValues.Count = 0 Then Throw New ArgumentNullException("runtimeParameterValues")

            myRuntimeParameterValues = runtimeParameterValues

            MyBase.FriendlyName = "Welche Werte möchten Sie verwenden?"
            MyBase.Description = "Bitte geben Sie die gewünschten Werte für Bedingungen innerhalb der Abfrage ein:"
            Me.AllFieldsEditable = True
        End Sub

        Public Overrides Sub InitializeStep()
            MyBase.InitializeStep()

            For Each runtimeParameterValue As RuntimeParameterValue In myRuntimeParameterValues
                ' Works on a clone, so the display name and editability set here stay local to
                ' this page.
                Dim field As Field = DirectCast(runtimeParameterValue.InputField.Field.Clone(), Field)
                field.FriendlyName = runtimeParameterValue.RuntimeParameterDefinition.FriendlyName
                If Not field.IsServerDetermined Then field.UserInterface = Field.UserInterfaceOption.Editable
                MyBase.Data.Add(field, runtimeParameterValue.Value)
            Next
        End Sub

        Public Overrides Function CommitStep() As Boolean
            If MyBase.CommitStep() Then
                For runtimeParameterNumber As Integer = 0 To myRuntimeParameterValues.Count - 1
                    ' Data position i matches collection position i because InitializeStep added
                    ' one entry per value in collection order.
                    myRuntimeParameterValues(runtimeParameterNumber).Value = MyBase.Data(runtimeParameterNumber).Value
                Next
                Return True
            Else
                Return False
            End If
        End Function
    End Class
End Namespace
