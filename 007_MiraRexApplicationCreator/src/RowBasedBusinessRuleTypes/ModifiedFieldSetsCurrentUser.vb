Imports MiraRex.ApplicationCreator.FieldTypes

Namespace RowBasedBusinessRuleTypes


  ''' <summary>
  ''' Class for setting a user name field to the current user when a field is modified.
  ''' </summary>
  Public Class ModifiedFieldSetsCurrentUser
    Inherits ModifiedFieldSetsOtherFieldBase
    ''' <param name="triggerField">The field whose modification triggers the setting of the user name.</param>
    ''' <param name="targetField">The user name string field that will be set.</param>
    ''' <param name="nullSetsNull">
    ''' When False the rule will do nothing when triggerField is set and current.<br></br>
    ''' When True the rule will also set the targetField to null when triggerField is set to null.
    ''' </param>
    Public Sub New(triggerField As Field, targetField As SystemUserNameField, nullSetsNull As Boolean)
      MyBase.New(triggerField, targetField, nullSetsNull)
    End Sub

    ''' <summary>
    ''' The trigger values are ignored, and the target gets the name of the user current at the time
    ''' of the call. The constructor only accepts a SystemUserNameField as target.
    ''' </summary>
    Protected Overrides Sub SetTargetValue(args As RowBasedBusinessRuleBase.InterceptionArgs, row As System.Data.DataRow, oldTriggerFieldValue As Object, newTriggerFieldValue As Object)
      Me.TargetFieldValue(row) = SystemUserNameField.GetCurrentUserName()
    End Sub


  End Class
End Namespace
