Namespace TableActions
Public Class ExecuteProcedureInvocationGroupTableAction
    Inherits InvokeWizardTableAction

    Public Sub New(ByVal viewName As String, ByVal options As TableActionOptions)
        ' The wizard receives the primary key of the row the action was invoked from.
        MyBase.New(viewName, options, Function(args) New ExecuteProcedureInvocationGroupWizard(args.InvokingPrimaryKey))
    End Sub

    ''' <summary>The action that ApplicationCompleter adds to the invocation group table, named like its wizard.</summary>
    Public Sub New()
        Me.New("ExecuteProcedureInvocationGroup", TableActionOptions.AllowedOnAnyAvailableRowOnAnyForm)
        Me.FriendlyName = "Befehlsgruppe ausführen"
    End Sub

End Class
End Namespace
