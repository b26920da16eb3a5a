Namespace DataChangeRequests
Public Class DataChangeRequestNewRowProposalTaskPaneItem
   Inherits MiraRex.ApplicationCreator.TaskPane.WizardItem

   Private myTable As Table

   Public Overrides ReadOnly Property MayOffer() As Boolean
      Get
         With ApplicationDescription.Database
            ' Offered only when the database has a change-request table and myTable has a
            ' DataChangeRequestTableAction. AndAlso skips the action lookup when the table is
            ' missing.
            Return Not .DataChangeRequestTable Is Nothing AndAlso Not myTable.TableActions.FindFirst(Of DataChangeRequestTableAction) Is Nothing
         End With
      End Get
   End Property
End Class
End Namespace
