Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.Wizards

Namespace DataOverviewCommands

    ''' <summary>
    ''' Like InvokeWizard, but the wizard is built from the args, so it can read the selected row.
    ''' Optionally, a field must hold a value in that row.
    ''' </summary>
    Public Class InvokeWizardOnSelectedRow
        Inherits DataOverviewCommandBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="InvokeWizardOnSelectedRow"/> class with the specified name, the function to use to create a <see cref="WizardBase">WizardBase</see> and a flag specifying whether to reload data after <see cref="DataOverviewCommandBase.Execute(DataOverviewCommandArgs)"/> when the wizard completes successfully.
        ''' </summary>
        ''' <param name="name">The name of the command.</param>
        ''' <param name="wizardCreator">The function to use to create a <see cref="WizardBase">WizardBase</see>.</param>
        ''' <param name="reloadDataAfterSuccess">Specifies whether to reload data after <see cref="DataOverviewCommandBase.Execute(DataOverviewCommandArgs)"/> when the wizard completes successfully.</param>
        Public Sub New(name As String, wizardCreator As Func(Of DataOverviewCommandArgs, WizardBase), reloadDataAfterSuccess As Boolean)
            ' This constructor leaves CheckedField as Nothing, so CanExecute then only requires a
            ' selected row.
            MyBase.New(name, True)
            If wizardCreator Is Nothing Then Throw New ArgumentNullException("wizardCreator")
            Me.myWizardCreator = wizardCreator
            Me.myReloadDataAfterSuccess = reloadDataAfterSuccess
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="InvokeWizardOnSelectedRow"/> class with the specified name, the function to use to create a <see cref="WizardBase">WizardBase</see>, a flag specifying whether to reload data after <see cref="DataOverviewCommandBase.Execute(DataOverviewCommandArgs)"/> when the wizard completes successfully, and the field that must have a value in the selected row.
        ''' </summary>
        ''' <param name="name">The name of the command.</param>
        ''' <param name="wizardCreator">The function to use to create a <see cref="WizardBase">WizardBase</see>.</param>
        ''' <param name="reloadDataAfterSuccess">Specifies whether to reload data after <see cref="DataOverviewCommandBase.Execute(DataOverviewCommandArgs)"/> when the wizard completes successfully.</param>
        ''' <param name="checkedField">A <see cref="Field">Field</see> that must be part of <see cref="DataOverviewCommandArgs.Query">DataOverviewCommandArgs.Query</see> and may not be DBNull.</param>
        Public Sub New(name As String, wizardCreator As Func(Of DataOverviewCommandArgs, WizardBase), reloadDataAfterSuccess As Boolean, checkedField As Field)
            MyBase.New(name, True)
            If wizardCreator Is Nothing Then Throw New ArgumentNullException("wizardCreator")
            ' With this constructor a checked field is mandatory. Use the other constructor to
            ' check for a row only.
            If checkedField Is Nothing Then Throw New ArgumentNullException("checkedField")
            Me.myWizardCreator = wizardCreator
            Me.myReloadDataAfterSuccess = reloadDataAfterSuccess
            Me._CheckedField = checkedField
        End Sub

        ''' <summary>
        ''' Receives the args of the Execute call, so the wizard is built for the row selected at
        ''' that moment.
        ''' </summary>
        Private myWizardCreator As Func(Of DataOverviewCommandArgs, WizardBase)

        Private myReloadDataAfterSuccess As Boolean

        ''' <summary>
        ''' Nothing means no field check. Otherwise the field must be an output field of the query
        ''' and must not be DBNull in the selected row.
        ''' </summary>
        Protected ReadOnly Property CheckedField() As Field

        ''' <summary>
        ''' Determines wether the <see cref="InvokeWizardOnSelectedRow"/> command can execute.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to evaluate against.</param>
        ''' <returns>True if the command can execute with the provided <see cref="DataOverviewCommandArgs"/>, False otherwise.</returns>
        Public Overrides Function CanExecute(args As DataOverviewCommandArgs) As Boolean
            If args Is Nothing Then Throw New ArgumentNullException("args")
            ' The output-field test comes first, so IsDBNull is only asked for a field the query
            ' actually returns. AndAlso makes that order binding.
            Return args.UnformattedRow IsNot Nothing AndAlso (Me.CheckedField Is Nothing OrElse (args.Query.GetOutputFields().Contains(Me.CheckedField) AndAlso Not args.IsDBNull(Me.CheckedField)))
        End Function

        ''' <summary>
        ''' Executes the <see cref="InvokeWizardOnSelectedRow"/> command.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to evaluate against.</param>
        Public Overrides Sub Execute(args As DataOverviewCommandArgs)
            ' CanExecute is not re-evaluated here. Callers are expected to check it before
            ' executing.
            If WizardDialog.InvokeWizard(ApplicationCompleter.DefaultApplicationCompleter.MainForm, Me.myWizardCreator.Invoke(args)) Then
                If Me.myReloadDataAfterSuccess Then
                    args.UserInterfaceConnector.ReloadData(True, False)
                End If
            End If
        End Sub

    End Class

End Namespace
