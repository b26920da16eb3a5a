' Maps task pane items to controls by item type. Each TaskPaneControlCreator accepts items of type
' TItem and builds a new TControl, handing it the ApplicationCompleter and the item.
' TaskPaneControlFactory keeps an ordered collection of creators and asks them in turn, returning
' the first match. So registration order decides which creator wins when item types overlap.
Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.TaskPane

Public Class TaskPaneControlCreator(Of TItem As ItemBase, TControl As {Control, ITaskPaneItemControl, New})
	Implements ITaskPaneControlCreator

#Region "Fields"
	Private myApplicationCompleter As ApplicationCompleter
#End Region


#Region "Construction"
	Public Sub New(ByVal applicationCompleter As ApplicationCompleter)
		MyBase.New()
		If applicationCompleter Is Nothing Then
			Throw New ArgumentNullException("applicationCompleter")
		Else
			myApplicationCompleter = applicationCompleter
		End If
	End Sub
#End Region


#Region "ITaskPaneControlCreator - Implementation"
	''' <summary>
	''' TypeOf also accepts subclasses of TItem, so a creator registered for a base item type also
	''' matches derived items.
	''' </summary>
	Public Function CanCreateControl(ByVal item As ItemBase) As Boolean Implements ITaskPaneControlCreator.CanCreateControl
		If item Is Nothing Then
			Throw New ArgumentNullException("item")
		Else
			Return TypeOf item Is TItem
		End If
	End Function

	''' <summary>
	''' Each call builds a fresh TControl through its parameterless constructor. Items of another
	''' type throw ArgumentException rather than returning Nothing.
	''' </summary>
	Public Function CreateControl(ByVal item As ItemBase) As Control Implements ITaskPaneControlCreator.CreateControl
		If item Is Nothing Then
			Throw New ArgumentNullException("item")
		ElseIf CanCreateControl(item) Then
			Dim newControl As TControl = New TControl
			newControl.ApplicationCompleter = myApplicationCompleter
			newControl.TaskPaneItem = item
			Return newControl
		Else
			Throw New ArgumentException("This TaskPaneControlCreator cannot create a control for the item " & item.Name)
		End If
	End Function
#End Region

End Class

Public Class TaskPaneControlCreatorCollection
	Inherits System.Collections.ObjectModel.Collection(Of ITaskPaneControlCreator)
End Class

Public Class TaskPaneControlFactory

#Region "Fields"
	Private myControlCreators As TaskPaneControlCreatorCollection
#End Region


#Region "Construction"
	Public Sub New()
		MyBase.New()
		myControlCreators = New TaskPaneControlCreatorCollection
	End Sub
#End Region


#Region "Public Methods"
	Public ReadOnly Property ControlCreators() As TaskPaneControlCreatorCollection
		Get
			Return myControlCreators
		End Get
	End Property

	''' <summary>
	''' Adds the six built-in creators to the end of the collection; calling it twice adds
	''' duplicates, and the earlier ones keep winning.
	''' </summary>
	Public Sub RegisterStandardTaskPaneControlCreators(ByVal applicationCompleter As ApplicationCompleter)
		With Me.ControlCreators
			.Add(New TaskPaneControlCreator(Of SearchTemplateItem, TaskPaneSearchTemplateItemControl)(applicationCompleter))
			.Add(New TaskPaneControlCreator(Of OpenTableItem, TaskPaneOpenTableItemControl)(applicationCompleter))
			.Add(New TaskPaneControlCreator(Of AddNewTableRowItem, TaskPaneAddNewTableRowItemControl)(applicationCompleter))
			.Add(New TaskPaneControlCreator(Of ProcedureItem, TaskPaneProcedureItemControl)(applicationCompleter))
			.Add(New TaskPaneControlCreator(Of TitleItem, TaskPaneTitleItemControl)(applicationCompleter))
			.Add(New TaskPaneControlCreator(Of WizardItem, TaskPaneWizardItemControl)(applicationCompleter))
		End With
	End Sub

	''' <summary>
	''' Unlike a single creator, returns Nothing when no registered creator accepts the item; only a
	''' null item throws.
	''' </summary>
	Public Function CreateControl(ByVal item As ItemBase) As Control
		If item Is Nothing Then
			Throw New ArgumentNullException("item")
		Else
			For Each creator As ITaskPaneControlCreator In Me.ControlCreators
				If creator.CanCreateControl(item) Then
					Return creator.CreateControl(item)
				End If
			Next
			Return Nothing
		End If
	End Function
#End Region

End Class
