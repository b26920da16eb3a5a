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

    ''' <summary>The action that DefaultForms adds to the row change log, named like its wizard; a logged change is a saved row.</summary>
    Public Sub New(ByVal row_change_log As RowChangeLogTable)
        Me.New("UndoLoggedRowChange", TableActionOptions.AllowedOnUnchangedRow Or TableActionOptions.AllowedOnAnyForm, row_change_log)
        Me.FriendlyName = "Änderung rückgängig machen"
    End Sub

End Class
End Namespace
