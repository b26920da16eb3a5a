Imports MiraRex.ApplicationCreator.DataOverview

Namespace DataOverviewCommands

    ''' <summary>
    ''' Opens the master form of one table for entering a new record. It does not use the selected
    ''' row.
    ''' </summary>
    Public Class ShowMasterFormForNewRow
        Inherits DataOverviewCommandBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="ShowMasterFormForNewRow"/> class with the specified table model.
        ''' </summary>
        ''' <param name="table">The table to manage.</param>
        Public Sub New(table As Table)
            ' The command name is "AddNew" followed by the table name. For example, table "Order"
            ' gives "AddNew" & "Order" = "AddNewOrder".
            MyBase.New("AddNew" & table.Name, True)
            Me.FriendlyName = table.FriendlyName & " anlegen"
            Me.Description = "Öffnet die Erfassung eines neuen Datensatzes in " & table.FriendlyName
            If table Is Nothing Then Throw New ArgumentNullException("table")
            ' Execute opens this form, so a table without a MasterForm cannot get this command.
            If table.MasterForm Is Nothing Then Throw New ArgumentNullException("The table must have a MasterForm.")
            Me.myTable = table
        End Sub

        ''' <summary>
        ''' Stores the manged table.
        ''' </summary>
        Private myTable As Table

        ''' <summary>
        ''' Determines wether the <see cref="ShowMasterFormForNewRow"/> command can execute.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to evaluate against.</param>
        ''' <returns>True if the command can execute with the provided <see cref="DataOverviewCommandArgs"/>, False otherwise.</returns>
        Public Overrides Function CanExecute(args As DataOverviewCommandArgs) As Boolean
            ' Depends only on the current user's create permission on the table's EditView. The
            ' selection in args is not consulted.
            Return myTable.EditView.GetCurrentUserPermissions().IsGranted(Operations.InsertIntoFirstTable)
        End Function

        ''' <summary>
        ''' Executes the <see cref="ShowMasterFormForNewRow"/> command.
        ''' </summary>
        ''' <param name="args">The <see cref="DataOverviewCommandArgs"/> to evaluate against.</param>
        Public Overrides Sub Execute(args As DataOverviewCommandArgs)
            ' Uses the Boolean overload instead of a record Guid, because there is no existing
            ' record to open.
            ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(Me.myTable.MasterForm, True)
        End Sub

    End Class

End Namespace
