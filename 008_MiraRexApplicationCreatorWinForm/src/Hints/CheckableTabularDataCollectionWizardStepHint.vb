Option Explicit On
Option Strict On

Namespace Hints
''' <summary>
''' Applies to checkable tabular data steps: whether rows are checked through check boxes or by
''' selecting whole rows.
''' </summary>
Public Class CheckableTabularDataCollectionWizardStepHint
	Inherits HintBase

	Private ReadOnly myStyle As CheckableTabularDataCollectionWizardStepStyle

	Public Sub New(ByVal style As CheckableTabularDataCollectionWizardStepStyle)
		myStyle = style
	End Sub

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is Wizards.CheckableTabularDataCollectionWizardStep
	End Function

	Public ReadOnly Property Style() As CheckableTabularDataCollectionWizardStepStyle
		Get
			Return myStyle
		End Get
	End Property

End Class
End Namespace
