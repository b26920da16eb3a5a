' Table action, allowed on any available row in any form, that opens the change request wizard
' modally for the invoking row, or for a new row when there is none.
Namespace DataChangeRequests
Public Class DataChangeRequestTableAction
   Inherits TableActionBase

   Public Sub New()
      MyBase.New("DataChangeRequest", MiraRex.ApplicationCreator.TableActionOptions.AllowedOnAnyAvailableRowOnAnyForm)
      Me.FriendlyName = "Änderung vorschlagen"
   End Sub

   Public Overrides Sub Action(ByVal args As TableActionArgs)
      Dim primaryKey As Guid

      ' Without an invoking row, Guid.Empty tells the wizard that no existing row is meant;
      ' otherwise the row's ID column must hold a Guid, or CType throws.
      If args.InvokingRow Is Nothing Then
         primaryKey = Guid.Empty
      Else
         primaryKey = CType(args.InvokingRow("ID"), Guid)
      End If

      Dim requestIsWanted = New DataChangeRequestWizard(args.Table, primaryKey)
      Using wizard = New WizardDialog(requestIsWanted)
         wizard.ShowDialog(ApplicationCompleter.DefaultApplicationCompleter.MainForm)
      End Using
   End Sub
End Class
End Namespace
