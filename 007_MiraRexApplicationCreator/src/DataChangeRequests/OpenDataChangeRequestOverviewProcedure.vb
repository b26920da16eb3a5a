' Declares an action-only procedure named ShowDataChangeRequestOverview, with a German display
' name and automatic offering switched on.
Namespace DataChangeRequests
  Public Class OpenDataChangeRequestOverviewProcedure
    Inherits Procedure

    Public Sub New()
      MyBase.New("ShowDataChangeRequestOverview", ProcedureUsage.ActionOnly)
      Me.FriendlyName = "Änderungsvorschläge bearbeiten"
      Me.AutoOffer = True
    End Sub
  End Class
End Namespace
