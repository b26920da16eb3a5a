Option Explicit On
Option Strict On

Namespace Hints
''' <summary>
''' Applies to wizards: the size of the wizard dialog and whether it runs modally or as an MDI
''' child of the main form.
''' </summary>
Public Class WizardLayoutHint
	Inherits HintBase

	Private ReadOnly myWindowWidth As Integer
	Private ReadOnly myWindowHeight As Integer
	Private ReadOnly myRunModal As Boolean

	Public Sub New(ByVal windowWidth As Integer, ByVal windowHeight As Integer, ByVal runModal As Boolean)
		myWindowWidth = windowWidth
		myWindowHeight = windowHeight
		myRunModal = runModal
	End Sub

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is Wizards.WizardBase
	End Function

	Public ReadOnly Property WindowWidth() As Integer
		Get
			Return myWindowWidth
		End Get
	End Property

	Public ReadOnly Property WindowHeight() As Integer
		Get
			Return myWindowHeight
		End Get
	End Property

	Public ReadOnly Property RunModal() As Boolean
		Get
			Return myRunModal
		End Get
	End Property

End Class
End Namespace
