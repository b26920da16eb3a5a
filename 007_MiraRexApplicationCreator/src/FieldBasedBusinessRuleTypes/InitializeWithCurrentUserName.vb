' Initializes a SystemUserNameField with the current user name, fetched once when the rule is
' constructed rather than per call.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

    Public Class InitializeWithCurrentUserName
        Inherits InitializeWithFixedInitialValue

        Public Sub New(ByVal [field] As SystemUserNameField)
            MyBase.New([field], SystemUserNameField.GetCurrentUserName())
        End Sub

    End Class

End Namespace
