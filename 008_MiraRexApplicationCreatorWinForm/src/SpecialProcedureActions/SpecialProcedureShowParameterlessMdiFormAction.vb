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
	Public Class SpecialProcedureShowParameterlessMdiFormAction(Of TForm As {Form, New})
		Inherits SpecialProcedureBase

		''' <summary>
		''' <c>True</c>, wenn die arbiträren Zugriffsbeschränkungen erfüllt sein müssen
		''' <see cref="Database.ArbitraryRestrictions"/>.
		''' </summary>
		Private myDemandArbitraryRestrictions As Boolean

		''' <summary>
		''' Erzeugt eine neue Sonderfunktion.
		''' </summary>
		Public Sub New()
		End Sub

		''' <summary>
		''' Erzeugt eine neue Sonderfunktion.
		''' </summary>
		''' <param name="demandArbitraryRestrictions">Wert für das Feld
		''' <see cref="myDemandArbitraryRestrictions"/></param>
		Public Sub New(ByVal demandArbitraryRestrictions As Boolean)
			myDemandArbitraryRestrictions = demandArbitraryRestrictions
		End Sub

		''' <inherits />
		Protected Overrides Sub Execute(ByVal args As SpecialProcedureWinFormsArguments)

			' Without the flag the form opens unchecked. With it, DemandAll(True) must return
			' True, or nothing is shown. The parameterless constructor leaves the flag False.
			If ((Not myDemandArbitraryRestrictions) OrElse
					DefaultObjects.ApplicationDescription.Database.ArbitraryRestrictions.DemandAll(True)) Then

				' A new instance is created on every execution, and no execution arguments are
				' passed to it.
				Dim form As TForm = Activator.CreateInstance(Of TForm)()
				' The main form must be an MDI container, or assigning MdiParent throws
				' ArgumentException.
				form.MdiParent = ApplicationCompleter.DefaultApplicationCompleter.MainForm
				form.Show()
			End If

		End Sub

	End Class

End Namespace
