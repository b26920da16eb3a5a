' The connector a QueryUserInterfaceConnector handler hands back to the definition that raised the
' event.
Namespace DataOverview
Public Class DataOverviewQueryUserInterfaceConnectorEventArgs

    Inherits EventArgs


    Property UserInterfaceConnector As IDataOverviewUserInterfaceConnector

End Class
End Namespace
