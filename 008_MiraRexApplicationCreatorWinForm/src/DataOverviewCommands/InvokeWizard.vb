Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.Wizards

Namespace DataOverviewCommands

    ''' <summary>
    ''' Starts a wizard that does not depend on the selected row. A flag decides whether the
    ''' overview is reloaded afterwards.
    ''' </summary>
    Public Class InvokeWizard
        Inherits DataOverviewCommandBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="InvokeWizard"/> class with the specified name, wizard creator and the flag wether to reload data after the wizard completed successfully.
        ''' </summary>
        ''' <param name="name">The name of the command.</param>
        ''' <param name="wizardCreator">The function to use to create a <see cref="WizardBase">WizardBase</see>.</param>
        ''' <param name="reloadDataAfterSuccess">Specifies whether to reload data after <see cref="DataOverviewCommandBase.Execute(DataOverviewCommandArgs)"/> when the wizard completes successfully.</param>
        Public Sub New(name As String, wizardCreator As Func(Of WizardBase), reloadDataAfterSuccess As Boolean)
            MyBase.New(name, True)
            If wizardCreator Is Nothing Then Throw New ArgumentNullException("wizardCreator")
            Me.myWizardCreator = wizardCreator
            Me.myReloadDataAfterSuccess = reloadDataAfterSuccess
        End Sub

        ''' <summary>
        ''' Invoked on every Execute, so each run gets a newly created wizard.
        ''' </summary>
        Private myWizardCreator As Func(Of WizardBase)

        ''' <summary>
        ''' A reload happens only when this is True and the wizard reports success.
        ''' </summary>
        Private myReloadDataAfterSuccess As Boolean

        ''' <summary>
        ''' Determines wether the <see cref="InvokeWizard"/> command can execute.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to evaluate against.</param>
        ''' <returns>True if the command can execute with the provided <see cref="DataOverviewCommandArgs"/>, False otherwise.</returns>
        Public Overrides Function CanExecute(args As DataOverviewCommandArgs) As Boolean
            ' Always available, regardless of selection or permissions.
            Return True
        End Function

        ''' <summary>
        ''' Executes the <see cref="InvokeWizard"/> command.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to evaluate against.</param>
        Public Overrides Sub Execute(args As DataOverviewCommandArgs)
            ' The wizard is shown with the application's main form as owner. A False result skips
            ' the reload.
            If WizardDialog.InvokeWizard(ApplicationCompleter.DefaultApplicationCompleter.MainForm, Me.myWizardCreator.Invoke()) Then
                If Me.myReloadDataAfterSuccess Then
                    args.UserInterfaceConnector.ReloadData(True, False)
                End If
            End If
        End Sub

    End Class

End Namespace
