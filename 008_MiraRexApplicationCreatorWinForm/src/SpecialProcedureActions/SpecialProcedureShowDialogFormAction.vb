Imports System.Windows.Forms

Namespace SpecialProcedureActions

	''' <summary>
	''' Zeigt ein Formular <see cref="Form"/> an, wenn eine Sonderfunktion aufgerufen wurde.
	''' </summary>
	''' <remarks>
	''' Diese Klasse kann als Aktion (<see cref="SpecialProcedureBase.ExecutionAction"/>)
	''' einer Sonderfunktion (<see cref="Procedure"/>) übergeben werden. Sie zeigt das
	''' in den Sonderfunktonsargumenten (<see cref="SpecialProcedureWinFormsArguments"/>)
	''' angegebene Formular an, wenn sie von der
	''' Sonderfunktionalität aufgerufen wird.
	''' </remarks>
	''' <typeparam name="TForm">Typ des Formulars, das bei Aufruf erzeugt und angezeigt
	''' werden soll.</typeparam>
	Public Class SpecialProcedureShowDialogFormAction(Of TForm As {[Form], ISpecialProcedureWinFormsParameterized, New})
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
			Dim form As TForm = Activator.CreateInstance(Of TForm)()
			' Must be set before ShowDialog, which blocks and runs the form's load handling.
			' Arguments assigned afterwards would arrive only after the form has closed.
			Try
				form.ExecutionArguments = args
				form.ShowDialog(args.ParameterDialog)
			Finally
				form.Dispose()
			End Try

		End Sub

	End Class

End Namespace
