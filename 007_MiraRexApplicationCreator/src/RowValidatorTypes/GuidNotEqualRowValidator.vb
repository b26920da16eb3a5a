' Rejects rows in which two Guid fields hold the same value. The comparison is left to the base
' class, which gets an Unequal comparison plus a must-not and a should-not message.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes
	Public Class GuidNotEqualRowValidator
		Inherits ComparingRowValidatorBase

		Public Sub New(ByVal action As RowValidatorAction, ByVal firstField As GuidField, ByVal secondField As GuidField)
			MyBase.New(action, firstField, secondField, ComparisonType.Unequal)
		End Sub

		Public Overrides Sub CheckRow(ByVal args As CheckRowArgs)
			MyBase.CheckValues(args, "{0} darf nicht denselben Inhalt wie {1} haben.", "{0} sollte nicht denselben Inhalt wie {1} haben.")
		End Sub
	End Class
End Namespace
