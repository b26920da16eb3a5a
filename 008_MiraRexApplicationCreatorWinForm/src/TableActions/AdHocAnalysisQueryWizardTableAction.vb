' A generic table action whose wizard creator builds a new T, which can be any
' AdHocAnalysisQueryWizardBase with a parameterless constructor.
Imports MiraRex.ApplicationCreator.Wizards

Namespace TableActions
Public Class AdHocAnalysisQueryWizardTableAction(Of T As {AdHocAnalysisQueryWizardBase, New})
    Inherits InvokeWizardTableAction

    Public Sub New(ByVal viewName As String, ByVal options As TableActionOptions)
        ' The New constraint on T is what allows New T here, and each call of the creator returns
        ' a fresh wizard.
        MyBase.New(viewName, options, Function() New T)
    End Sub

End Class
End Namespace
