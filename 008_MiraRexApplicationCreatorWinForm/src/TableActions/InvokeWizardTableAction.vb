Namespace TableActions
''' <summary>
''' Eine <see cref="TableActionBase"/>, die einen Assistenten aufruft.
''' </summary>
Public Class InvokeWizardTableAction
    Inherits TableActionBase

    Dim myCreator As TableActionWizardCreator

    ''' <summary>
    ''' Erstellt ein neue Instanz der <see cref="InvokeWizardTableAction"/>-Klasse.
    ''' </summary>
    ''' <param name="name">Interner Name der Aktion.</param>
    ''' <param name="options">Optionen für die Aktion. Das Flag <see cref="TableActionOptions.WillOpenForm"/> wird 
    ''' hierbei berücksichtigt.</param>
    ''' <param name="creator">Ein Objekt, mit dessen Hilfe der Assistent generiert wird.</param>
    Public Sub New(ByVal name As String, ByVal options As TableActionOptions, ByVal creator As TableActionWizardCreator)
        ' The wizard flag is always added, so this action is shown with "..." even if the caller
        ' left the flag out.
        MyBase.New(name, options Or TableActionOptions.WillOpenForm)

        If creator Is Nothing Then Throw New ArgumentNullException("creator")

        myCreator = creator
    End Sub

    ''' <summary>
    ''' Ruft den Assistenten auf. Für weitere Informationen siehe <see cref="TableActionBase.Action"/>.
    ''' </summary>
    Public Overrides Sub Action(args As TableActionArgs)
        ' The creator is called every time the action runs, with that run's arguments. The main
        ' form owns the wizard dialog.
        WizardDialog.InvokeWizard(ApplicationCompleter.DefaultApplicationCompleter.MainForm, myCreator.Invoke(args))
    End Sub

End Class
End Namespace
