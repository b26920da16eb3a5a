' Initializes a TimeSpanTickField with the ticks elapsed since local midnight, returned as a Long
' and read anew on each GetInitialValue call.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    Public Class InitializeWithCurrentTimeOfDay
        Inherits InitializeFieldValueBase

        Public Sub New(ByVal [field] As TimeSpanTickField)
            MyBase.New([field])
        End Sub

        Protected Overrides Function GetInitialValue() As Object

            Return System.DateTime.Now.TimeOfDay.Ticks

        End Function

    End Class

End Namespace
