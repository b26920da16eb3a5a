Option Strict On
Imports MiraRex.Utilities

Namespace DataOverview

	''' <summary>Abstrakte, basierende Klasse, alle in einer Datenübersichtsdefinition enthaltene Befehle
	''' sollten von einer Klasse in diesem Namespace abgeleitet werden.</summary>
	Public MustInherit Class DataOverviewCommandBase
		Inherits NamedObject
		Implements IDataOverviewCommand


		''' <summary>Erstellt eine neue DataOverviewCommandBase-Instanz (wird nur von Vererbungsklassen genutzt).</summary>
		''' <param name="name">Der Objektname.</param>
		''' <param name="willOpenForm">True, wenn der Befehl bei der Ausführung stets ein Fenster öffnet.</param>
		Protected Sub New(ByVal name As String, ByVal willOpenForm As Boolean)
			MyBase.New(name)
			' WillOpenForm is fixed at construction and has no setter.
			myWillOpenForm = willOpenForm
			' Every command counts as important unless a derived class resets IsImportant.
			IsImportant = True
		End Sub

		Public Property IsImportant As Boolean Implements IDataOverviewCommand.IsImportant

		Public ReadOnly Property WillOpenForm() As Boolean Implements IDataOverviewCommand.WillOpenForm
			Get
				Return myWillOpenForm
			End Get
		End Property
		Private myWillOpenForm As Boolean


		''' <summary>Liefert die Sammlung der angegebenen Zusatzinfos.</summary>
		Public ReadOnly Property Hints() As HintBaseCollection Implements IDataOverviewCommand.Hints
			Get
				Return myHints
			End Get
		End Property
		''' <summary>
		''' The collection is created once with this command as owner, and its reference cannot be
		''' replaced.
		''' </summary>
		Private ReadOnly myHints As New HintBaseCollection(Me)


		Public MustOverride Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean Implements IDataOverviewCommand.CanExecute

		Public MustOverride Sub Execute(ByVal args As DataOverviewCommandArgs) Implements IDataOverviewCommand.Execute

	End Class


End Namespace
