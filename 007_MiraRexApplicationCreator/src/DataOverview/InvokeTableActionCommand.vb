' A data-overview command that runs a table action against the row whose key the command arguments
' carry for a given Guid field. CanExecute and Execute take the same path: read the key, look the
' row up through a fresh TableAccessor, and pass a TableActionArgs built from it to the action.
' CanOffer decides availability and Action does the work. Only the four-argument constructor can
' ask for the overview to be reloaded afterwards.
Imports MiraRex.ApplicationCreator.DataAccessorTypes
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace DataOverview
	Public Class InvokeTableActionCommand
		Inherits DataOverviewCommandBase

#Region "Fields"
		Private myTable As Table
		Private myKeyField As GuidField
		Private myAction As TableActionBase
		Private myRequeryDataOverviewAfterExecution As Boolean
#End Region
#Region "Constructors"
		Public Sub New(ByVal table As Table, ByVal keyField As GuidField, ByVal action As TableActionBase)
			' The base receives the action's name and whether the action will open a form.
			MyBase.New(action.Name, action(TableActionOptions.WillOpenForm))

			If table Is Nothing Then Throw New ArgumentNullException("table")
			If keyField Is Nothing Then Throw New ArgumentNullException("keyField")

			FriendlyName = action.FriendlyName

			myTable = table
			myKeyField = keyField
			myAction = action
		End Sub
		Public Sub New(ByVal table As Table, ByVal keyField As GuidField, ByVal action As TableActionBase, ByVal requeryDataOverviewAfterExecution As Boolean)
			MyBase.New(action.Name, action(TableActionOptions.WillOpenForm))

			If table Is Nothing Then Throw New ArgumentNullException("table")
			If keyField Is Nothing Then Throw New ArgumentNullException("keyField")

			FriendlyName = action.FriendlyName

			myTable = table
			myKeyField = keyField
			myAction = action
			myRequeryDataOverviewAfterExecution = requeryDataOverviewAfterExecution
		End Sub
#End Region
#Region "Overrides"
		Public Overrides Function CanExecute(ByVal args As DataOverviewCommandArgs) As Boolean
			Dim key As Guid = args.GuidValue(myKeyField)
			' An empty key, or a key with no matching row, makes the command unavailable rather
			' than raising an error.
			If Not key = Guid.Empty Then
				Dim accessor As TableAccessor = New TableAccessor(myTable)
				Dim row As DataRow = accessor.FindRow(key)

				If Not row Is Nothing Then
					Return myAction.CanOffer(New TableActionArgs(myTable, row, Nothing, Nothing, accessor))
				End If
			End If

			Return False
		End Function
		Public Overrides Sub Execute(ByVal args As DataOverviewCommandArgs)
			Dim key As Guid = args.GuidValue(myKeyField)
			If Not key = Guid.Empty Then
				Dim accessor As TableAccessor = New TableAccessor(myTable)
				Dim row As DataRow = accessor.FindRow(key)

				If Not row Is Nothing Then
					myAction.Action(New TableActionArgs(myTable, row, Nothing, Nothing, accessor))
					' Reloading happens only after the action ran on a found row, and only when a
					' user interface connector is present.
					If myRequeryDataOverviewAfterExecution AndAlso Not args.UserInterfaceConnector Is Nothing Then args.UserInterfaceConnector.ReloadData(True, False)
				End If
			End If
		End Sub
#End Region
	End Class
End Namespace
