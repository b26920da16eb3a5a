' Restricts the comparing validator base to two DateTimeField values. The comparison kind is
' chosen by each subclass and handed to the base unchanged.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowValidatorTypes

	Public MustInherit Class DateTimeComparingRowValidatorBase
		Inherits ComparingRowValidatorBase

		Protected Sub New(ByVal action As RowValidatorAction, ByVal firstField As DateTimeField, ByVal secondField As DateTimeField, ByVal comparison As ComparingRowValidatorBase.ComparisonType)
			MyBase.New(action, firstField, secondField, comparison)
		End Sub

	End Class

End Namespace
