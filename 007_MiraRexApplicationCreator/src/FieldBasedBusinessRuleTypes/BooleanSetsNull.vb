' Supplies the trigger condition for a FieldSetsNullBase rule that watches a BooleanField. Both
' constructors hand the watched field and the other field or fields to the base and keep the
' triggering value, and IsConditionMet judges each ActionArgs the base passes in.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
Imports MiraRex.Utilities.ArgumentValidation

Namespace FieldBasedBusinessRuleTypes

    Public Class BooleanSetsNull
        Inherits FieldSetsNullBase

#Region " Constructrors "

        Public Sub New(ByVal [field] As BooleanField, ByVal triggeringValue As Boolean, ByVal otherField As Field)
            MyBase.New([field], otherField)
            Me._TriggeringValue = triggeringValue
        End Sub

        Public Sub New(ByVal [field] As BooleanField, ByVal triggeringValue As Boolean, ByVal ParamArray otherFields As Field())
            MyBase.New([field], otherFields)
            Me._TriggeringValue = triggeringValue
        End Sub

#End Region

        Private _TriggeringValue As Boolean
        Public ReadOnly Property TriggeringValue() As Boolean
            Get
                Return Me._TriggeringValue
            End Get
        End Property

        Protected Overrides Function IsConditionMet(ByVal args As FieldBasedBusinessRuleBase.ActionArgs) As Boolean
            ' True only when the new value equals TriggeringValue. For example, with
            ' TriggeringValue False, a new value of False meets the condition. A NewValue boxed as
            ' another type makes DirectCast throw InvalidCastException.
            Return DirectCast(args.NewValue, Boolean) = Me.TriggeringValue
        End Function

    End Class

End Namespace
