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
	Public Class SpecialProcedureShowMdiFormAction(Of TForm As {Form, ISpecialProcedureWinFormsParameterized, New})
		Inherits SpecialProcedureBase

		''' <summary>
		''' Erzeugt eine neue Sonderfunktion.
		''' </summary>
		Public Sub New()
		End Sub

		''' <inherits />
		Protected Overrides Sub Execute(ByVal args As SpecialProcedureWinFormsArguments)

			Dim form As TForm = Activator.CreateInstance(Of TForm)()
			form.MdiParent = ApplicationCompleter.DefaultApplicationCompleter.MainForm
			' Assigned before Show, so the form's load handling already sees the arguments. The
			' main form must be an MDI container, or setting MdiParent throws.
			form.ExecutionArguments = args
			form.Show()

		End Sub

	End Class

End Namespace
