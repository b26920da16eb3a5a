' Enables or disables the controls of one or more dependent fields according to the value a
' boolean field is changed to.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace FieldBasedBusinessRuleTypes

  Public Class BooleanFieldEnablesFields
    Inherits FieldBasedBusinessRuleBase

    Public Sub New(ByVal watchedBooleanField As BooleanField, ByVal trueMeansEnable As Boolean, ByVal fieldToEnableOrDisable As Field)
      MyBase.New(watchedBooleanField, fieldToEnableOrDisable)
      _TrueMeansEnable = trueMeansEnable
    End Sub
    Public Sub New(ByVal watchedBooleanField As BooleanField, ByVal trueMeansEnable As Boolean, ByVal ParamArray fieldsToEnableOrDisable As Field())
      MyBase.New(watchedBooleanField, fieldsToEnableOrDisable)
      _TrueMeansEnable = trueMeansEnable
    End Sub

    Public ReadOnly Property TrueMeansEnable As Boolean

#Region " Hauptlogik der Aktion "

    Public Overrides Sub Action(ByVal args As FieldBasedBusinessRuleBase.ActionArgs)
      ' Fields are enabled when the new value equals TrueMeansEnable and disabled otherwise; with
      ' TrueMeansEnable False, a True value disables them. DirectCast requires a Boolean, so a
      ' DBNull value throws here.
      If DirectCast(args.NewValue, Boolean) <> TrueMeansEnable Then
        DisableNeededFieldControls(args.Connector)
      Else
        EnableNeededFieldControls(args.Connector)
      End If
    End Sub

#End Region

  End Class

End Namespace
