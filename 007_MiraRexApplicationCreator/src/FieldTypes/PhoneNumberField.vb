' A StringField for phone numbers that, once added to a table, registers a FormatPhoneNumber rule
' watching itself. Its Check also calls EnsurePhoneNumberDialStrategyOption on the object three
' Parent levels up.
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes

Namespace FieldTypes

    Public Class PhoneNumberField
        Inherits StringField

        Public Sub New(ByVal name As String, ByVal isNullable As Boolean, ByVal minLength As Integer, ByVal maxLength As Integer)
            MyBase.New(name, isNullable, minLength, maxLength)
        End Sub

        Public Overrides Sub [NotifyAddedToTable]()
            MyBase.NotifyAddedToTable()
            ' The rule is added only when none already watches this field, so a repeated
            ' notification adds no duplicate. With no Parent, nothing is added.
            If Parent IsNot Nothing AndAlso _
                    Parent.FieldBasedBusinessRules.OfType(Of FormatPhoneNumber).Where(
                        Function(rule As FormatPhoneNumber) rule.WatchedField Is Me).FirstOrDefault Is Nothing Then
                Parent.FieldBasedBusinessRules.Add(
                    New FormatPhoneNumber(Me))
            End If
        End Sub

        Public Overrides Sub [Check]()
            MyBase.Check()
            Parent.Parent.Parent.EnsurePhoneNumberDialStrategyOption()
        End Sub

    End Class

End Namespace
