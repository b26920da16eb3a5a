' Hosts a data overview grid as a single wizard step. Assigning WizardStep binds the control to a
' DataOverviewWizardStep, initializes the embedded overview from that step's settings and loads
' its data. From then on, the step's GetData event is answered with the grid's last selected row.
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.Utilities

Public Class DataOverviewWizardStepControl
    Implements IWizardStepControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Private WithEvents myWizardStep As DataOverviewWizardStep

    Public Property WizardStep() As WizardStepBase Implements IWizardStepControl.WizardStep
        Get
            Return Me.myWizardStep
        End Get
        Set(ByVal value As WizardStepBase)
            If value Is Nothing Then Throw New PropertyNullException("WizardStep")
            ' Assigning the same instance again passes this check and re-runs initialization and
            ' reload; only a different step is rejected.
            If Not Me.myWizardStep Is Nothing AndAlso Not Me.myWizardStep Is value Then _
                Throw New ArgumentException("WizardStep can only be set once.")
            ' CType throws InvalidCastException for any other WizardStepBase type, and assigning
            ' the WithEvents field attaches the GetData handler.
            Me.myWizardStep = CType(value, DataOverviewWizardStep)
            Me.CtlDataOverviewControl.Initialize(Me.myWizardStep.Definition, Me.myWizardStep.FriendlyName, _
                Me.myWizardStep.Description, Me.myWizardStep.InitialFilterFieldValues, Me.myWizardStep.ShowCommands)
            Me.CtlDataOverviewControl.ReloadData(True, False)
        End Set
    End Property

    Private Sub myWizardStep_GetData(ByVal sender As Object, ByVal e As DataOverviewWizardStepGetDataEventArgs) _
            Handles myWizardStep.GetData
        e.LastSelectedCommandArgs = Me.CtlDataOverviewControl.LastSelectedRowArgs
    End Sub

    Public Sub CompleteInitialization() Implements IWizardStepControl.CompleteInitialization
    End Sub

End Class
