' Action that puts its builder's text on the clipboard; the same builder's result decides in
' CanOffer whether the action is offered.
Option Strict On
Option Explicit On
Option Infer Off


Namespace TableActionTypes
	Public Class CopyTextToClipboard
		Inherits TextBuildingTableActionBase

		Public Sub New(ByVal name As String, ByVal builder As TextBuildingTableActionBase.ITextBuilder)
			MyBase.New(name, builder)
		End Sub

		Public Overrides Sub Action(ByVal args As TableActionArgs)
			My.Computer.Clipboard.SetText(Me.Builder.BuildText(args))
		End Sub
	End Class
End Namespace
