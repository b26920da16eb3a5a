Imports MiraRex.ApplicationCreator.Wizards

Namespace SpecialProcedureActions

    ''' <summary>
    ''' Ruft einen Assistenten auf, wenn eine Sonderfunktion aufgerufen wurde.
    ''' </summary>
    ''' <remarks>
    ''' Diese Klasse kann als Aktion (<see cref="SpecialProcedureBase.ExecutionAction"/>)
    ''' einer Sonderfunktion (<see cref="Procedure"/>) übergeben werden. Sie ruft einen
    ''' in der Assistentendefinition (<see cref="WizardDefinitionBase"/>)
    ''' angegebenen Assistenten (<see cref="WizardDefinitionBase.WizardType"/>) auf, wenn 
    ''' sie von der Sonderfunktionalität aufgerufen wird.
    ''' </remarks>
    Public Class InvokeWizardSpecialProcedureAction
        Inherits SpecialProcedureBase

        ''' <summary>
        ''' Invoked once per execution, so each run gets a freshly built wizard. It is never
        ''' Nothing, because both constructors reject a missing creator.
        ''' </summary>
        Private myWizardCreator As Func(Of WizardBase)

        ''' <summary>
        ''' Erzeugt eine neue Sonderfunktion.
        ''' </summary>
        ''' <param name="wizardCreator"><see cref="Func"/>, die den Assistenten aufbaut, der aufgerufen werden soll, <c>Nothing</c> nicht erlaubt.</param>
        Public Sub New(ByVal wizardCreator As Func(Of WizardBase))
            ' check parameters
            If (wizardCreator Is Nothing) Then Throw New ArgumentNullException("wizardCreator")
            ' store argument values
            myWizardCreator = wizardCreator
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Sonderfunktion.
        ''' </summary>
        ''' <param name="demandArbitraryRestrictions">Wert für Eigenschaft <see cref="DemandArbitraryRestrictions"/>.</param>
        ''' <param name="wizardCreator"><see cref="Func"/>, die den Assistenten aufbaut, der aufgerufen werden soll, <c>Nothing</c> nicht erlaubt.</param>
        Public Sub New(ByVal demandArbitraryRestrictions As Boolean, ByVal wizardCreator As Func(Of WizardBase))
            ' check parameters
            If (wizardCreator Is Nothing) Then Throw New ArgumentNullException("wizardCreator")
            ' store argument values
            myWizardCreator = wizardCreator
            ' Without this constructor the property keeps its default False, so the wizard opens
            ' without a check.
            Me.DemandArbitraryRestrictions = demandArbitraryRestrictions
        End Sub

        ''' <summary>
        ''' <c>True</c>, wenn die arbiträren Zugriffsbeschränkungen erfüllt sein müssen
        ''' <see cref="Database.ArbitraryRestrictions"/>.
        ''' </summary>
        Public Property DemandArbitraryRestrictions As Boolean


        ''' <inherits />
        Protected Overrides Sub Execute(ByVal args As SpecialProcedureWinFormsArguments)
            ' The creator is called only after the check passes, so a denied user never causes a
            ' wizard to be built.
            If ((Not Me.DemandArbitraryRestrictions) OrElse
                DefaultObjects.ApplicationDescription.Database.
                    ArbitraryRestrictions.
                    DemandAll(True)) Then
                ' When no parameter dialog is present, the main form is used as the owner.
                WizardDialog.InvokeWizard(If(args.ParameterDialog Is Nothing, ApplicationCompleter.DefaultApplicationCompleter.MainForm, args.ParameterDialog), myWizardCreator.Invoke())
            End If
        End Sub

    End Class

End Namespace
