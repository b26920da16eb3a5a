' Initializes a YearField with the year of today's local date, an Integer read anew each time
' GetInitialValue runs.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    Public Class InitializeWithCurrentYear
        Inherits InitializeFieldValueBase

        Public Sub New(ByVal [field] As YearField)
            MyBase.New([field])
        End Sub

        Protected Overrides Function GetInitialValue() As Object
            Return System.DateTime.Today.Year
        End Function

    End Class

End Namespace
