Imports System.Windows.Forms

Namespace SpecialProcedureActions

    ''' <summary>
    ''' Zeigt ein Formular <see cref="Form"/> an, wenn eine Sonderfunktion aufgerufen wurde.
    ''' </summary>
    ''' <remarks>
    ''' Diese Klasse kann als Aktion (<see cref="SpecialProcedureBase.ExecutionAction"/>)
    ''' einer Sonderfunktion (<see cref="Procedure"/>) übergeben werden. Sie zeigt das
    ''' im Generic: <typeparamref name="TForm"/> angegebene Formular an, wenn sie von der
    ''' Sonderfunktionalität aufgerufen wird.
    ''' </remarks>
    ''' <typeparam name="TForm">Typ des Formulars, das bei Aufruf erzeugt und angezeigt
    ''' werden soll.</typeparam>
    Public Class SpecialProcedureShowParameterlessDialogFormAction(Of TForm As {Form, New})
        Inherits SpecialProcedureBase

        ''' <summary>
        ''' Erzeugt eine neue Sonderfunktion.
        ''' </summary>
        Public Sub New()
            ' nothing to do
        End Sub

        ''' <inherits />
        Protected Overrides Sub Execute(ByVal args As SpecialProcedureWinFormsArguments)

            ' create the form instance and show it
            Using form As TForm = Activator.CreateInstance(Of TForm)()
                ' Blocks until the form is closed. Unlike the MDI variants, no access restriction is
                ' checked and no arguments reach the form. The parameter dialog, possibly Nothing,
                ' becomes the owner.
                form.ShowDialog(args.ParameterDialog)
            End Using

        End Sub

    End Class

End Namespace
