' Carries the actions offered for a bitmap attachment field, set at construction and changeable
' later through the property; it applies only to BitmapAttachmentField targets.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Hints
Public Class BitmapAttachmentFieldHint
	Inherits HintBase

	Public Sub New(ByVal offeredActions As BitmapAttachmentFieldOfferedActions)
		Me.OfferedActions = offeredActions
	End Sub

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is BitmapAttachmentField
	End Function

	Public Property OfferedActions() As BitmapAttachmentFieldOfferedActions

End Class
End Namespace
