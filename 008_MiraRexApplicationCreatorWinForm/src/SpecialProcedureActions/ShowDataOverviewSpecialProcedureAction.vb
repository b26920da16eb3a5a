Imports MiraRex.ApplicationCreator.DataOverview

Namespace SpecialProcedureActions

	''' <summary>
	''' Ruft eine Übersicht auf, wenn eine Sonderfunktion aufgerufen wurde.
	''' </summary>
	''' <remarks>
	''' Diese Klasse kann als Aktion (<see cref="SpecialProcedureBase.ExecutionAction"/>)
	''' einer Sonderfunktion (<see cref="Procedure"/>) übergeben werden. Sie zeigt eine
	''' in der Übersichtsdefinition (<see cref="DataOverviewDefinitionBase"/>)
	''' angegebene Übersicht an, wenn sie von der Sonderfunktionalität aufgerufen wird.
	''' </remarks>
	Public Class ShowDataOverviewSpecialProcedureAction
		Implements ISpecialProcedureAction

		''' <summary>
		''' Set by every constructor and never Nothing, because each one rejects a missing creator.
		''' </summary>
		Private myDefinitionCreator As Func(Of DataOverviewDefinitionBase)
		Private myDemandArbitraryRestrictions As Boolean
		''' <summary>
		''' The same collection instance is passed to every execution. Constructors only add to it,
		''' so the single-argument constructor leaves it empty.
		''' </summary>
		Private myInitialFilterValues As New IdentifierNameValuePairCollection(True)

		''' <summary>
		''' Erzeugt eine neue Sonderfunktion.
		''' </summary>
		''' <param name="definitionCreator">Funktion zur Erzeugung der 
		''' <see cref="DataOverviewDefinitionBase">Definition</see> der Übersicht;
		''' <c>Nothing</c> nicht erlaubt.</param>
		Public Sub New(ByVal definitionCreator As Func(Of DataOverviewDefinitionBase))
			' check parameters
			If (definitionCreator Is Nothing) Then Throw New ArgumentNullException("definitionCreator")
			' store argument values
			myDefinitionCreator = definitionCreator
		End Sub

		''' <summary>
		''' Erzeugt eine neue Sonderfunktion mit Eigenschaften über die Initialisierung der
		''' Filterfelder.
		''' </summary>
		''' <param name="definitionCreator">Funktion zur Erzeugung der 
		''' <see cref="DataOverviewDefinitionBase">Definition</see> der Übersicht;
		''' <c>Nothing</c> nicht erlaubt.</param>
		''' <param name="demandArbitraryRestrictions"><c>True</c>, wenn die arbiträren
		''' Zugriffsbeschränkungen erfüllt sein müssen.</param>
		''' <param name="initialFilterFieldValues">Initiale Anfangswerte der Filter,
		''' <c>Nothing</c> nicht erlaubt.</param>
		Public Sub New(ByVal definitionCreator As Func(Of DataOverviewDefinitionBase), ByVal demandArbitraryRestrictions As Boolean, ByVal initialFilterFieldValues As IdentifierNameValuePairCollection)
			' check parameters
			If (definitionCreator Is Nothing) Then Throw New ArgumentNullException("definitionCreator")
			' The passed collection is not stored. Its entries are added to myInitialFilterValues
			' instead.
			If (initialFilterFieldValues Is Nothing) Then Throw New ArgumentNullException("initialFilterFieldValues")
			' store argument values
			myDefinitionCreator = definitionCreator
			myDemandArbitraryRestrictions = demandArbitraryRestrictions
			' store initial filter values
			myInitialFilterValues.AddRange(initialFilterFieldValues)
		End Sub

		''' <summary>
		''' Erzeugt eine neue Sonderfunktion mit Eigenschaften über die Initialisierung des
		''' Filterfelder.
		''' </summary>
		''' <param name="definitionCreator">Funktion zur Erzeugung der 
		''' <see cref="DataOverviewDefinitionBase">Definition</see> der Übersicht;
		''' <c>Nothing</c> nicht erlaubt.</param>
		''' <param name="demandArbitraryRestrictions"><c>True</c>, wenn die arbiträren
		''' Zugriffsbeschränkungen erfüllt sein müssen.</param>
		''' <param name="filterFieldName">Der Name des Filterfeldes</param>
		''' <param name="initialValue">Der initiale Anfangswert des Filters</param>
		Public Sub New(ByVal definitionCreator As Func(Of DataOverviewDefinitionBase), ByVal demandArbitraryRestrictions As Boolean, ByVal filterFieldName As String, ByVal initialValue As Object)
			' check parameters
			If (definitionCreator Is Nothing) Then Throw New ArgumentNullException("definitionCreator")
			' An empty name is also rejected with ArgumentNullException rather than
			' ArgumentException.
			If (String.IsNullOrEmpty(filterFieldName)) Then Throw New ArgumentNullException("filterFieldName")
			If (initialValue Is Nothing) Then Throw New ArgumentNullException("initialValue")
			' store argument values
			myDefinitionCreator = definitionCreator
			myDemandArbitraryRestrictions = demandArbitraryRestrictions
			' store initial filter values
			myInitialFilterValues.Add(filterFieldName, initialValue)
		End Sub

		''' <summary>
		''' Erzeugt eine neue Sonderfunktion mit Eigenschaften über die Überprüfung der
		''' arbiträren Zugriffsbeschränkungen. 
		''' </summary>
		''' <param name="definitionCreator">Funktion zur Erzeugung der 
		''' <see cref="DataOverviewDefinitionBase">Definition</see> der Übersicht;
		''' <c>Nothing</c> nicht erlaubt.</param>
		''' <param name="demandArbitraryRestrictions"><c>True</c>, wenn die arbiträren
		''' Zugriffsbeschränkungen erfüllt sein müssen.</param>
		Public Sub New(ByVal definitionCreator As Func(Of DataOverviewDefinitionBase), ByVal demandArbitraryRestrictions As Boolean)
			' check parameters
			If (definitionCreator Is Nothing) Then Throw New ArgumentNullException("definitionCreator")
			' store argument values
			myDefinitionCreator = definitionCreator
			myDemandArbitraryRestrictions = demandArbitraryRestrictions
		End Sub

		''' <inherits />
		Public Overridable Sub Execute(ByVal args As SpecialProcedureActionArguments) Implements ISpecialProcedureAction.Execute
			' check parameters
			If (args Is Nothing) Then Throw New ArgumentNullException("args")
			' Passes only if no restriction's Demand(True) returns False. Evaluation stops at the
			' first failing restriction, and an empty restriction list passes.
			If ((Not myDemandArbitraryRestrictions) OrElse
				DefaultObjects.ApplicationDescription.Database.
					ArbitraryRestrictions.
					Where(Function(restriction) Not restriction.Demand(True)).
					FirstOrDefault() Is Nothing) Then
				' The definition is created anew for each execution, while the filter values are
				' the shared collection.
				ApplicationCompleter.DefaultApplicationCompleter.ShowDataOverview(myDefinitionCreator.Invoke(), myInitialFilterValues)
			End If
		End Sub

	End Class

End Namespace
