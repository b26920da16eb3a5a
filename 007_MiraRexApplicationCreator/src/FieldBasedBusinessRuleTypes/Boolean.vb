' Forces one or more boolean fields of a row to a fixed value when a watched field changes in a
' particular way. The abstract base runs the shared Action: it asks the subclass whether its
' condition holds for the new value and, only if it does, writes ForcedValue into every needed
' field through the row indexer. Subclasses supply only the condition, one by comparing the new
' value with a boolean, the other by testing the new value for DBNull.
Namespace FieldBasedBusinessRuleTypes
	Public MustInherit Class FieldSetsBooleanBase
		Inherits FieldBasedBusinessRuleBase
		Protected MustOverride Function IsConditionMet(ByVal args As ActionArgs) As Boolean

		Protected Sub New(ByVal field As Field, ByVal otherField As FieldTypes.BooleanField, ByVal forcedValue As Boolean)
			MyBase.New(field, otherField)
			Me.ForcedValue = forcedValue
		End Sub
		Protected Sub New(ByVal field As Field, ByVal otherFields() As FieldTypes.BooleanField, ByVal forcedValue As Boolean)
			MyBase.New(field, otherFields)
			Me.ForcedValue = forcedValue
		End Sub

		''' <summary>
		''' Nothing is written when the condition fails, so the target fields keep whatever value
		''' they had; the rule never sets them back.
		''' </summary>
		Public Overrides Sub Action(ByVal args As MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs)
			Dim met As Boolean = IsConditionMet(args)
			If met Then
				For Each fld As Field In NeededFields
					Me(args.Row, fld) = ForcedValue
				Next fld
			End If
		End Sub

		Public ReadOnly Property ForcedValue As Boolean
	End Class

	Public Class BooleanSetsBoolean
		Inherits FieldSetsBooleanBase
		Public ReadOnly Property TriggeringValue As Boolean

		Public Sub New(ByVal field As Global.MiraRex.ApplicationCreator.FieldTypes.BooleanField, ByVal triggeringValue As Boolean, ByVal otherField As Global.MiraRex.ApplicationCreator.FieldTypes.BooleanField, ByVal forcedValue As Boolean)
			MyBase.New(field, otherField, forcedValue)
			Me.TriggeringValue = triggeringValue
		End Sub

		Public Sub New(ByVal field As Global.MiraRex.ApplicationCreator.FieldTypes.BooleanField, ByVal triggeringValue As Boolean, ByVal otherFields() As FieldTypes.BooleanField, ByVal forcedValue As Boolean)
			MyBase.New(field, otherFields, forcedValue)
			Me.TriggeringValue = triggeringValue
		End Sub

		Protected Overrides Function IsConditionMet(ByVal args As MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs) As Boolean
			' DirectCast requires a boxed Boolean, so a DBNull new value throws
			' InvalidCastException instead of returning False.
			Return DirectCast(args.NewValue, Boolean) = TriggeringValue
		End Function
	End Class

	Public Class NullSetsBoolean
		Inherits FieldSetsBooleanBase
		Public ReadOnly Property SetIfNull As Boolean

		Public Sub New(ByVal field As Global.MiraRex.ApplicationCreator.Field, ByVal setIfNull As Boolean, ByVal otherField As Global.MiraRex.ApplicationCreator.FieldTypes.BooleanField, ByVal forcedValue As Boolean)
			MyBase.New(field, otherField, forcedValue)
			Me.SetIfNull = setIfNull
		End Sub
		Public Sub New(ByVal field As Global.MiraRex.ApplicationCreator.Field, ByVal setIfNull As Boolean, ByVal otherFields() As FieldTypes.BooleanField, ByVal forcedValue As Boolean)
			MyBase.New(field, otherFields, forcedValue)
			Me.SetIfNull = setIfNull
		End Sub

		Protected Overrides Function IsConditionMet(ByVal args As MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs) As Boolean
			' With SetIfNull True the rule fires when the new value is DBNull; with False it fires
			' on any non-null value, so entering a value forces the targets.
			Return (Convert.IsDBNull(args.NewValue) = SetIfNull)
		End Function
	End Class
End Namespace
