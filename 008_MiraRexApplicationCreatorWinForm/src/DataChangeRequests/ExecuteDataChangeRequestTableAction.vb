' Table action that opens the wizard for executing a change request as a modal dialog over the
' main form. It is offered only for requests whose state is still new or failed.
Namespace DataChangeRequests
Public Class ExecuteDataChangeRequestTableAction
   Inherits TableActionBase

   Public Sub New()
      MyBase.New("ExecuteDataChangeRequest", MiraRex.ApplicationCreator.TableActionOptions.AllowedOnAnyAvailableRowOnAnyForm Or TableActionOptions.WillOpenForm)
      Me.FriendlyName = "Änderungsvorschlag bearbeiten"
   End Sub

   Public Overrides Function CanOffer(ByVal args As TableActionArgs) As Boolean
      ' The State column must hold a value convertible to the state enum; requests in any other
      ' state, such as Realized, are not offered the action.
      Dim state = CType(args.InvokingRow("State"), TableTypes.DataChangeRequestTable.StateValue)
      Return state = TableTypes.DataChangeRequestTable.StateValue.NewRequest Or state = TableTypes.DataChangeRequestTable.StateValue.Failed
   End Function

   Public Overrides Sub Action(ByVal args As TableActionArgs)
      ' Using disposes the dialog once the modal call returns.
      Using wizard = New WizardDialog(New ExecuteDataChangeRequestWizard(args.InvokingPrimaryKey))
         wizard.ShowDialog(ApplicationCompleter.DefaultApplicationCompleter.MainForm)
      End Using
   End Sub
End Class
End Namespace
