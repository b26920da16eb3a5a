Imports MiraRex.ApplicationCreator.DataOverview
Imports MiraRex.ApplicationCreator.Wizards
Imports MiraRex.ApplicationCreator
Imports MiraRex.ApplicationCreator.WinForms.DataChangeRequests

Namespace DataOverviewCommands
''' <summary>
''' Invokes a <see cref="DataChangeRequestWizard">DataChangeRequestWizard</see>.
''' </summary>
Public Class InvokeSuggestNewRowWizard
    Inherits InvokeWizard

    ''' <summary>
    ''' Initialisiert das Objekt.
    ''' </summary>
    ''' <param name="viewName">Der Name der Command.</param>
    ''' <param name="et">Die Tabelle, über die ein neuer Datensatz erstellt werden soll.</param>
    Public Sub New(ByVal viewName As String, ByVal et As Table)
        ' VB requires MyBase.New as the first statement, so et is validated afterwards. The
        ' factory captures et and passes Guid.Empty instead of a row key.
        MyBase.New(viewName, Function() New DataChangeRequests.DataChangeRequestWizard(et, Guid.Empty), False)
        If et Is Nothing Then Throw New ArgumentNullException("et")
        ' A table whose IsNew is True is rejected.
        If et.IsNew Then Throw New InvalidOperationException("Die Tabelle darf noch nicht in der ApplicationCreator enthalten sein.")
    End Sub

End Class
End Namespace
