' Initializes a DateTimeField with today's local date at midnight; unlike InitializeWithNow, this
' value skips TrimToUsage.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    Public Class InitializeWithToday
        Inherits InitializeFieldValueBase

        Public Sub New(ByVal [field] As DateTimeField)
            MyBase.New([field])
        End Sub

        Protected Overrides Function GetInitialValue() As Object

            Return System.DateTime.Today

        End Function

    End Class

End Namespace
