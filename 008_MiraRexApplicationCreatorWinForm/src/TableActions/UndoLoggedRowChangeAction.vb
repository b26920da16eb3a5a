Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator.TableTypes

Namespace TableActions
Friend Class UndoLoggedRowChangeAction
    Inherits InvokeWizardTableAction

    Public Sub New(ByVal viewName As String, ByVal options As TableActionOptions, ByVal row_change_log As RowChangeLogTable)
        ' MyBase.New must come first, so row_change_log is checked afterwards. The wizard gets
        ' Nothing, the log table and the invoking row's key.
        MyBase.New(viewName, options, Function(args) New UndoLoggedRowChangeWizard(Nothing, row_change_log, args.InvokingPrimaryKey))
        If row_change_log Is Nothing Then Throw New ArgumentNullException("row_change_log")
    End Sub

End Class
End Namespace
