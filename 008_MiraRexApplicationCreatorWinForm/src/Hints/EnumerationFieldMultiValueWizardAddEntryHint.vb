' Abstract hint for an EnumerationField that lets a multi-value wizard add entries. Subclasses
' implement AddEntry to build an entry for the given field. They may also override the command
' name, which defaults to DefaultAddEntryCommandFriendlyName, and the description, which defaults
' to empty.
Option Explicit On 
Option Strict On

Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Hints
Public MustInherit Class EnumerationFieldMultiValueWizardAddEntryHint
	Inherits HintBase

#Region "Constants"
	Public Const DefaultAddEntryCommandFriendlyName As String = "Eintrag hinzufügen..."
#End Region

	Public MustOverride Function AddEntry(ByVal field As EnumerationField) As EnumerationField.Entry

	Protected Sub New()
	End Sub

	Public Overridable ReadOnly Property AddEntryCommandFriendlyName() As String
		Get
			Return DefaultAddEntryCommandFriendlyName
		End Get
	End Property

	Public Overridable ReadOnly Property AddEntryCommandDescription() As String
		Get
			Return String.Empty
		End Get
	End Property

	Public Overrides Function IsApplicableToType(ByVal targetParent As IHintable) As Boolean
		Return TypeOf targetParent Is EnumerationField
	End Function

End Class
End Namespace
