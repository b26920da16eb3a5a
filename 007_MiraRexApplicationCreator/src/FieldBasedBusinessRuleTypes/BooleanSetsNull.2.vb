Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes
    ''' <summary>
    ''' A business rule that sets the fields provided upon entry as null (Nothing, if not nullable) for a <see cref="BooleanField" /> that has a specific value.
    ''' </summary>
    <Serializable()>
    Public Class BooleanSetsNull
        Inherits FieldSetsNullBase

        ' Field Watched By Base class

        Private _TriggeringValue As Boolean
        ''' <summary>
        ''' Gets the triggering <see cref="BooleanField" /> value to nullify all other fields.
        ''' </summary>
        Public ReadOnly Property TriggeringValue As Boolean
            Get
                Return _TriggeringValue
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="field">The Field whose values awaken this business rule.</param>
        ''' <param name="triggeringValue">The <see cref="BooleanField" /> value to nullify all other fields.</param>
        ''' <param name="otherField">The field that should be nullified.</param>
        Public Sub New(field As BooleanField, triggeringValue As Boolean, _
                       otherField As Field)

            MyBase.New(field, otherField)

            ' Stored after the base constructor. IsConditionMet compares each new value against
            ' it.
            _TriggeringValue = triggeringValue

        End Sub

        ''' <summary>
        ''' Creates a new instance of this class.
        ''' </summary>
        ''' <param name="field">The Field whose values awaken this business rule.</param>
        ''' <param name="triggeringValue">The <see cref="BooleanField" /> value to nullify all other fields.</param>
        ''' <param name="otherFields">An array of other fields that should be nullified.</param>
        Public Sub New(field As BooleanField, triggeringValue As Boolean, _
                       ParamArray otherFields() As Field)

            ' ParamArray overload for clearing several fields from the same trigger.
            MyBase.New(field, otherFields)

            _TriggeringValue = triggeringValue

        End Sub

#Region "FieldSetsNullBase"

        Protected Overrides Function IsConditionMet(args As FieldBasedBusinessRuleBase.ActionArgs) As Boolean

            ' NewValue must be a boxed Boolean; a value of any other type throws
            ' InvalidCastException here.
            Return DirectCast(args.NewValue, Boolean) = Me.TriggeringValue

        End Function

#End Region

    End Class

End Namespace
