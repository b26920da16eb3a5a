Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Data
Imports Path = MiraRex.ApplicationCreator.AdHocAnalysis.Path

Namespace RowBasedBusinessRuleTypes

  ''' <summary>
  ''' Class for setting a date field that was modified to the current date time.
  ''' </summary>
  Public Class ModifiedFieldSetsCurrentDateTime
    Inherits ModifiedFieldSetsOtherFieldBase
    ''' <param name="triggerField">The field whose modification triggers the setting of the date field.</param>
    ''' <param name="targetField">The datetime field that will be set</param>
    ''' <param name="nullSetsNull">
    ''' When False the rule will do nothing when triggerField is set and current.<br></br>
    ''' When True the rule will also set the targetField to null when triggerField is set to null.
    ''' </param>
    Public Sub New(triggerField As Field, targetField As DateTimeField, nullSetsNull As Boolean)
      MyBase.New(triggerField, targetField, nullSetsNull)
    End Sub

    Protected Overrides Sub SetTargetValue(args As RowBasedBusinessRuleBase.InterceptionArgs, row As DataRow, oldTriggerFieldValue As Object, newTriggerFieldValue As Object)
      ' This stamps local machine time (DateTime.Now), not UTC, passed through the field's
      ' TrimToUsage. The old and new trigger values are ignored. The cast holds because the
      ' constructor only accepts a DateTimeField target.
      Me.TargetFieldValue(row) = CType(TargetField, DateTimeField).TrimToUsage(DateTime.Now)
    End Sub

  End Class
End Namespace
