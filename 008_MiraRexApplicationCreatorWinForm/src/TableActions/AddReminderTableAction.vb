Namespace TableActions

  ''' <summary>
  ''' TableAction to invoke a wizard for creating a new reminder.
  ''' </summary>
  Partial Public Class AddReminderTableAction
    Inherits InvokeWizardTableAction

#Region "Constructor/Finisher"

    ''' <summary>The reminder refers to the row the action was invoked from.</summary>
    Public Sub New()
      MyBase.New("AddReminder", TableActionOptions.AllowedOnUnchangedRow Or TableActionOptions.AllowedOnAnyForm, _
                 Function(args) New MiraRex.ApplicationCreator.Wizards.NewReminderWizard(args.Table, args.InvokingPrimaryKey))
      Me.FriendlyName = "Neue Wiedervorlage"
    End Sub

    ''' <summary>
    ''' Creates a new instance of <c>AddReminderTableAction</c> for every
    ''' <see cref="Table" /> that is not a system table and has a master form,
    ''' and adds it to the table's actions.
    ''' </summary>
    Public Shared Sub CreateAndAttachToAllTables()
      ' Runs once over the current table list; tables added after this call get no reminder
      ' action.
      For Each table As Table In DefaultObjects.ApplicationDescription.Database.Tables
        ' System tables and tables without a master form are skipped.
        If Not table.IsSystemTable AndAlso Not table.MasterForm Is Nothing Then
          table.TableActions.Add(New AddReminderTableAction())
        End If
      Next
    End Sub

#End Region

  End Class

End Namespace
