' Task pane entry that starts a change request wizard proposing a new row for one table, offered
' only when a change request table exists and the table has a change request action.
Namespace DataChangeRequests
Public Class DataChangeRequestNewRowProposalTaskPaneItem
   Inherits MiraRex.ApplicationCreator.TaskPane.WizardItem

   Private myTable As Table

   ''' <summary>Offers a change request that proposes a new row of table.</summary>
   Public Sub New(ByVal table As Table)
      ' Guid.Empty as primary key means no existing row is targeted.
      MyBase.New(table.Name & "NewRowProposal", Function() New DataChangeRequestWizard(table, Guid.Empty))
      myTable = table
   End Sub

   Public Overrides ReadOnly Property MayOffer() As Boolean
      Get
         With DefaultObjects.ApplicationDescription.Database
            Return Not .DataChangeRequestTable Is Nothing AndAlso Not myTable.TableActions.FindFirst(Of DataChangeRequestTableAction) Is Nothing
         End With
      End Get
   End Property
End Class
End Namespace
