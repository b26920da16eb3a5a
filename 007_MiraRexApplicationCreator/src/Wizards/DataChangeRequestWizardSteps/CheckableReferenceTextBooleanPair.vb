' Pairs a reference field, kept as the tag, with the display text DataChangeRequestWizard produces
' for it.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace Wizards.DataChangeRequestWizardSteps
	Public Class CheckableReferenceTextBooleanPair
		Inherits TaggedTextBooleanPair(Of ReferenceField)

#Region "Constructors"
		Public Sub New(ByVal reference As ReferenceField)
			MyBase.New(reference, DataChangeRequestWizard.GetReferenceText(reference))
		End Sub
#End Region
	End Class
End Namespace
