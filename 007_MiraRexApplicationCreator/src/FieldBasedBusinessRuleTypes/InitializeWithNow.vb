' Initializes a DateTimeField with the local current date and time, first passed through
' TrimToUsage of the watched field, which the code casts back to DateTimeField.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    Public Class InitializeWithNow
        Inherits InitializeFieldValueBase

        Public Sub New(ByVal [field] As DateTimeField)
            MyBase.New([field])
        End Sub

        Protected Overrides Function GetInitialValue() As Object

            Return DirectCast(WatchedField, DateTimeField).TrimToUsage(System.DateTime.Now)

        End Function

    End Class

End Namespace
