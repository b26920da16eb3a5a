Imports System
Imports System.Linq
Imports MiraRex.ApplicationCreator.FieldBasedBusinessRuleTypes

Namespace FieldTypes

  ' ALWAYS OVERRIDE FUNCTIONALITY IN FieldBasedBusinessRuleTypes.FormatPhoneNumber
  ' WHEN ADDING / CHANGING CLASS BEHAVIOR HERE BECAUSE THESE CLASSES IMPLEMENT
  ' THE MAGIC THAT ACTUALLY HAPPENS.

  Public Class PhoneNumberField
    Inherits StringField

    ''' <summary>
    ''' The actual formatting is done by the FormatPhoneNumber rule attached to the parent table.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal isNullable As Boolean,
                   ByVal minLength As Integer, ByVal maxLength As Integer)
      MyBase.New(name, isNullable, minLength, maxLength)
    End Sub


    ' Wird aufgerufen, nachdem das Datenbankfeld zu seiner übergeordneten Tabelle
    ' hinzugefügt wurde.

    Public Overrides Sub NotifyAddedToTable()
      MyBase.NotifyAddedToTable()

      ' Each field gets exactly one FormatPhoneNumber rule. The WatchedField test keeps repeated
      ' notifications from adding duplicates, and without a parent no rule is added.
      If Me.Parent IsNot Nothing Then
        If Me.Parent.FieldBasedBusinessRules _
              .OfType(Of FormatPhoneNumber)() _
              .Where(Function(rule As FormatPhoneNumber)
                       Return rule.WatchedField Is Me
                     End Function).FirstOrDefault() Is Nothing Then
          Me.Parent.FieldBasedBusinessRules.Add(New FormatPhoneNumber(Me))
        End If
      End If
    End Sub

  End Class

End Namespace
