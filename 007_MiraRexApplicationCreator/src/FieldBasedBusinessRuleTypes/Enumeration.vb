' Rules driven by an enumeration field compare each new value against a locked set of entries that
' all come from one EnumerationField, and the result selects a positive or negative action that
' subclasses define. The base validates the entries and target fields once at construction and
' owns the matching logic in Action. One subclass clears and disables the target fields on the
' positive action and re-enables them otherwise; the other only toggles whether the target
' controls are enabled. A negation flag inverts which outcome counts as positive.
Namespace FieldBasedBusinessRuleTypes
	Public MustInherit Class EnumerationValueDependentRuleBase
		Inherits FieldBasedBusinessRuleBase

		Private myNegated As Boolean
		''' <summary>
		''' Holds the entries to match and is locked once NewInternal has filled it.
		''' </summary>
		Private myValues As New Utilities.Collections.UniqueReferenceItemsCollection(Of FieldTypes.EnumerationField.Entry)

		''' <summary>
		''' Runs after the base constructor has been given the first entry's parent as the watched
		''' field, so every entry must share that parent; otherwise the entries would not belong to
		''' the watched field.
		''' </summary>
		Private Sub NewInternal(ByVal values() As FieldTypes.EnumerationField.Entry, ByVal negated As Boolean, ByVal otherFields As Global.MiraRex.ApplicationCreator.Field())
			If values Is Nothing OrElse values.Length = 0 Then
				Throw New ArgumentNullException("values")
			End If
			If otherFields Is Nothing OrElse otherFields.Length = 0 Then
				Throw New ArgumentNullException("otherFields")
			End If
			For Each v As FieldTypes.EnumerationField.Entry In values
				If Not v.Parent Is values(0).Parent Then
					Throw New ArgumentException("All values must belong to the same EnumerationField.")
				End If
			Next
			myValues.AddRange(values)
			myValues.Lock()
			myNegated = negated
		End Sub

		Protected Sub New(ByVal value As FieldTypes.EnumerationField.Entry, ByVal otherField As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(value.Parent, New Global.MiraRex.ApplicationCreator.Field() {otherField})
			Me.NewInternal(New FieldTypes.EnumerationField.Entry() {value}, False, New Global.MiraRex.ApplicationCreator.Field() {otherField})
		End Sub
		Protected Sub New(ByVal value As FieldTypes.EnumerationField.Entry, ByVal otherFields() As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(value.Parent, otherFields)
			Me.NewInternal(New FieldTypes.EnumerationField.Entry() {value}, False, otherFields)
		End Sub
		Protected Sub New(ByVal values() As Global.MiraRex.ApplicationCreator.FieldTypes.EnumerationField.Entry, ByVal negated As Boolean, ByVal otherFields() As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(values(0).Parent, otherFields)
			Me.NewInternal(values, negated, otherFields)
		End Sub

		Public Overrides Sub Action(ByVal args As Global.MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs)
			' A DBNull value triggers neither action, so the target fields keep their current
			' enabled state and contents.
			If Not Convert.IsDBNull(args.NewValue) Then
				Dim condMet As Boolean
				For Each value As FieldTypes.EnumerationField.Entry In myValues
					' Matching compares the entry's numeric Value with the new value unboxed as
					' Integer, and the first hit ends the search.
					If value.Value.CompareTo(DirectCast(args.NewValue, Integer)) = 0 Then
						condMet = True
						Exit For
					End If
				Next value
				' Truth table: not negated and matched, or negated and unmatched, gives the
				' positive action; for example, with Negated True and a value of 3 that is not in
				' the set, PerformAction(args, True) runs.
				If condMet = Negated Then
					Me.PerformAction(args, False)
				Else
					Me.PerformAction(args, True)
				End If
			End If
		End Sub

		Protected MustOverride Sub PerformAction(ByVal args As ActionArgs, ByVal positiveAction As Boolean)

		Protected ReadOnly Property Values As Utilities.Collections.UniqueReferenceItemsCollection(Of FieldTypes.EnumerationField.Entry)
			Get
				Return myValues
			End Get
		End Property

		Public ReadOnly Property Entries As FieldTypes.EnumerationField.Entry()
			Get
				Return myValues.ToArray()
			End Get
		End Property
		Public ReadOnly Property Negated As Boolean
			Get
				Return myNegated
			End Get
		End Property
	End Class

	Public Class EnumerationValueSetsNull
		Inherits EnumerationValueDependentRuleBase


		Public Sub New(ByVal value As Global.MiraRex.ApplicationCreator.FieldTypes.EnumerationField.Entry, ByVal otherField As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(value, otherField)
		End Sub
		Public Sub New(ByVal value As Global.MiraRex.ApplicationCreator.FieldTypes.EnumerationField.Entry, ByVal ParamArray otherFields() As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(value, otherFields)
		End Sub
		Public Sub New(ByVal values() As Global.MiraRex.ApplicationCreator.FieldTypes.EnumerationField.Entry, ByVal negated As Boolean, ByVal ParamArray otherFields() As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(values, negated, otherFields)
		End Sub

		Protected Overrides Sub PerformAction(ByVal args As Global.MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs, ByVal positiveAction As Boolean)
			If positiveAction Then
				' Clears the target values and disables their controls; the negative branch
				' re-enables them and moves focus to the first one.
				Me.SetNeededFieldsNull(args.Row)
				Me.DisableNeededFieldControls(args.Connector)
			Else
				Me.EnableNeededFieldControls(args.Connector)
				Me.SetFocusToFirstNeededField(args.Connector)
			End If
		End Sub
	End Class

	Public Class EnumerationValueEnablesFields
		Inherits EnumerationValueDependentRuleBase


		Public Sub New(ByVal value As Global.MiraRex.ApplicationCreator.FieldTypes.EnumerationField.Entry, ByVal otherField As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(value, otherField)
		End Sub
		Public Sub New(ByVal value As Global.MiraRex.ApplicationCreator.FieldTypes.EnumerationField.Entry, ByVal ParamArray otherFields() As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(value, otherFields)
		End Sub
		''' <summary>
		''' The disable flag is passed on as Negated: with True, a value in the set disables the
		''' fields and any other non-null value enables them.
		''' </summary>
		Public Sub New(ByVal values() As Global.MiraRex.ApplicationCreator.FieldTypes.EnumerationField.Entry, ByVal disable As Boolean, ByVal ParamArray otherFields() As Global.MiraRex.ApplicationCreator.Field)
			MyBase.New(values, disable, otherFields)
		End Sub

		Protected Overrides Sub PerformAction(ByVal args As Global.MiraRex.ApplicationCreator.FieldBasedBusinessRuleBase.ActionArgs, ByVal positiveAction As Boolean)
			If positiveAction Then
				Me.EnableNeededFieldControls(args.Connector)
			Else
				Me.DisableNeededFieldControls(args.Connector)
			End If
		End Sub
	End Class
End Namespace
