' Task pane link that, when clicked, opens the master form of the item's table through the
' ApplicationCompleter. It gives itself a default icon when base creation succeeds and none was
' set.
Option Strict On
Option Explicit On

Imports MiraRex.ApplicationCreator.TaskPane

Public Class TaskPaneAddNewTableRowItemControl
	Inherits TaskPaneLinkItemControlBase

	Public Sub New()
		MyBase.New()
		Me.InitializeComponent()
	End Sub

	Private Sub TaskPaneAddNewTableRowItemControl_TaskPaneLinkItemClicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TaskPaneLinkItemClicked
		Me.ApplicationCompleter.ShowDatabaseForm(CType(Me.TaskPaneItem, AddNewTableRowItem).Table.MasterForm, True)
	End Sub


	''' <summary>
	''' The default icon is applied only when the base creation returns True; a False result is
	''' passed straight through.
	''' </summary>
	Public Overrides Function CreateTaskPaneControls(ByVal factory As TaskPaneControlFactory) As Boolean
		If MyBase.CreateTaskPaneControls(factory) Then
			If Me.Icon Is Nothing Then
				Me.Icon = My.Resources.Resources.DefaultAddNewTableRowTaskPaneIcon.ToBitmap
			End If
			Return True
		End If
		Return False
	End Function

End Class
