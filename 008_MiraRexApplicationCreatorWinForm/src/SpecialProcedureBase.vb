''' <summary>
''' Basisklasse für eine Aktion zum Ausführen einer Sonderfunktion unter 
''' Windows-Forms.
''' </summary>
''' <remarks>
''' Wird in der Sonderfunktion ein Parameter erfragt, ist in den Argumenten der Ausführung ein Verweis auf den 
''' Parameterdialog enthalten.
''' </remarks>
Public MustInherit Class SpecialProcedureBase
    Implements ISpecialProcedureAction

    ''' <summary>
    ''' Ausführen der Sonderfunktion.
    ''' </summary>
    ''' <param name="args">Argument der Ausführung.</param>
    Protected MustOverride Sub Execute(ByVal args As SpecialProcedureWinFormsArguments)


    ''' <summary>
    ''' Erzeugt eine neue Instanz der Klasse <see cref="SpecialProcedureBase"/>.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' Ausführen der Sonderfunktion.
    ''' </summary>
    ''' <param name="args">Argument der Ausführung.</param>
    Public Sub Execute(args As SpecialProcedureActionArguments) Implements ISpecialProcedureAction.Execute
        ' DirectCast throws InvalidCastException for any other argument type. Nothing passes
        ' through unchanged to the override.
        Execute(DirectCast(args, SpecialProcedureWinFormsArguments))
    End Sub

End Class
