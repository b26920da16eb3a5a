' Form that previews a printout of one change request by binding its report viewer to the print
' data.
Namespace DataChangeRequests
'''<summary>
'''Displays a preview for printing a data change proposal.
'''</summary>
Public Class DataChangeRequestPrintPreview
   Inherits MiraRex.WinForms.StandardForms.PersistentAppearanceForm

   Public Sub New()
      InitializeComponent()
   End Sub

   Private myPrintData As DataChangeRequestPrintData
   Public Property PrintData() As DataChangeRequestPrintData
      Get
         Return myPrintData
      End Get
      Set(ByVal value As DataChangeRequestPrintData)
         myPrintData = value
         ' The data source is rebound before the refresh, so the report renders the newly assigned
         ' data.
         Me.DataChangeRequestPrintDataBindingSource.DataSource = myPrintData
         Me.CtlReportViewer.RefreshReport()
      End Set
   End Property

   Protected Overrides ReadOnly Property PersistedAppearanceKey() As String
      Get
         ' The key for the persisted window appearance is derived from the form's Name.
         Return MyBase.Name & "PersistedApperance"
      End Get
   End Property
End Class
End Namespace
