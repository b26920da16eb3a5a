' Removes a history table from the model. The base table's HistoryBeforeSaveInterceptor rule is
' removed at once. Removal of the history's detail table is then queued ahead of removal of the
' history table itself.
Namespace UpdateActions
    ''' -----------------------------------------------------------------------------
    ''' Project	 : MiraRex.ApplicationCreator
    ''' Class	 : UpdateActions.RemoveHistoryTable
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Remove a history table.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Class RemoveHistoryTable
        Inherits RecursiveUpdateActionBase

        Public Sub New(ByVal historyTable As TableTypes.HistoryTable)
            MyBase.New(historyTable.Parent.Parent)

            ' The removal happens directly on the model during construction, not as a queued
            ' sub-action. It takes the first interceptor of that type that FindFirst returns.
            historyTable.BaseTable.RowBasedBusinessRules.Remove(historyTable.BaseTable.RowBasedBusinessRules.FindFirst(Of TableTypes.HistoryTable.HistoryBeforeSaveInterceptor))

            SubActions.Add(New RemoveTable(historyTable.DetailTable))
            SubActions.Add(New RemoveTable(historyTable))
        End Sub

    End Class
End Namespace
