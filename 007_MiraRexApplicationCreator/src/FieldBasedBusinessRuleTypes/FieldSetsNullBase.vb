Imports MiraRex.Utilities.Collections


Namespace FieldBasedBusinessRuleTypes
    ''' <summary>
    ''' The action method of a FieldSetsNull type checks a condition on the field changed
    ''' previously, and sets connected fields to null or enables them again.
    ''' </summary>
    Public MustInherit Class FieldSetsNullBase
        Inherits FieldBasedBusinessRuleBase

        ''' <summary>
        ''' Returns whether this condition is met. If yes, fields are set null.
        ''' </summary>
        Protected MustOverride Function IsConditionMet(ByVal args As FieldBasedBusinessRuleBase.ActionArgs) As Boolean


        ''' <summary>
        ''' Constructs FieldSetsNull.
        ''' </summary>
        Protected Sub New(ByVal field As Field, ByVal otherField As Field)
            MyBase.New(field, otherField)
        End Sub

        ''' <summary>
        ''' Constructs FieldSetsNull.
        ''' </summary>
        Protected Sub New(ByVal field As Field, ByVal otherFields() As Field)
            MyBase.New(field, otherFields)
        End Sub


        ''' <summary>
        ''' Gets or sets whether to supplement default values to fields that become enabled again
        ''' after being set to null. Only works with DefaultableField instances, and only sets
        ''' default values in the db or if the control already displays the default value.
        ''' </summary>
        Public Property SupplementDefaultValuesToNotNulledFields() As Boolean

        ''' <summary>
        ''' Gets or sets whether to disable controls to fields set to null by this rule. Does not
        ''' work with fields that can hold arbitrary values and need to remain enabled.
        ''' </summary>
        Public Property DisableNulledFields() As Boolean = True

        ''' <summary>
        ''' Gets or sets whether to move the focus to the first field set to not null by this rule
        ''' after being set not null. Use it in dependence of fields actually to be enabled.
        ''' </summary>
        Public Property SetFocusToFirstFieldNotNulled() As Boolean = True


        ''' <summary>
        ''' Executes the rule.
        ''' </summary>
        Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
            ' When the condition holds, needed fields are nulled and optionally disabled.
            ' Otherwise they optionally get defaults, are re-enabled and may receive focus.
            With args
                If IsConditionMet(args) Then
                    SetNeededFieldsNull(.Row)
                    ' DisableNulledFields also controls re-enabling below. With it False, control
                    ' states are never touched.
                    If DisableNulledFields Then DisableNeededFieldControls(.Connector)
                Else
                    ' Runs before enabling, so controls come back with the defaults already in the
                    ' row.
                    If SupplementDefaultValuesToNotNulledFields Then SetNullNeededFieldsToDefaultValue(.Row)
                    If DisableNulledFields Then EnableNeededFieldControls(.Connector)
                    ' Needs at least one needed field. An empty otherFields array throws here
                    ' while this option is True, which is the default.
                    If SetFocusToFirstFieldNotNulled Then SetFocusToFirstNeededField(.Connector)
                End If
            End With
        End Sub


    End Class

End Namespace


Namespace FieldBasedBusinessRuleTypes
    ''' <summary>
    ''' The field sets others to null if and only if it itself is null (or not null).
    ''' </summary>
    Public Class NullSetsNull
        Inherits FieldSetsNullBase

        Public Sub New(ByVal field As Field, ByVal otherField As Field)
            MyBase.New(field, otherField)
            ' The short constructors always null on null and never supplement defaults.
            Me.NullSetsNull = True
        End Sub

        Public Sub New(ByVal field As Field, ByVal otherFields() As Field)
            MyBase.New(field, otherFields)
            Me.NullSetsNull = True
        End Sub

        Public Sub New(ByVal field As Field, ByVal nullSetsNull As Boolean, ByVal supplementDefaultValues As Boolean,
                       ByVal otherField As Field)
            MyBase.New(field, otherField)
            Me.NullSetsNull = nullSetsNull
            Me.SupplementDefaultValuesToNotNulledFields = supplementDefaultValues
        End Sub

        ''' <summary>
        ''' ParamArray lets the fields be listed inline after the flags.
        ''' </summary>
        Public Sub New(ByVal field As Field, ByVal nullSetsNull As Boolean, ByVal supplementDefaultValues As Boolean,
                       ByVal ParamArray otherFields() As Field)
            MyBase.New(field, otherFields)
            Me.NullSetsNull = nullSetsNull
            Me.SupplementDefaultValuesToNotNulledFields = supplementDefaultValues
        End Sub

        ''' <summary>
        ''' Returns whether the action condition is met, i.e. whether the new value being null
        ''' matches NullSetsNull.
        ''' </summary>
        Protected Overrides Function IsConditionMet(ByVal args As FieldBasedBusinessRuleBase.ActionArgs) As Boolean
            ' With NullSetsNull True, a DBNull NewValue meets the condition. With it False, any
            ' non-null value such as 5 meets it.
            Return (Convert.IsDBNull(args.NewValue) = Me.NullSetsNull)
        End Function

        ''' <summary>
        ''' Gets whether null sets others to null (true) or not null sets others to null (false).
        ''' </summary>
        Public ReadOnly Property NullSetsNull() As Boolean

    End Class

End Namespace
