Namespace TableActions
    ''' <summary>
    ''' A table action that opens a row in its own form.
    ''' </summary>
    Friend Class OpenRowInSeparateFormTableAction
        Inherits TableActionBase

#Region "Constructor"

        ''' <summary>
        ''' Creates a new instance of this table action.
        ''' </summary>
        ''' <param name="table">The table this action should be associated with.</param>
        Friend Sub New(table As Table)
            ' AllowedOnAnyAvailableRow, because the invoking row's primary key selects the row to open;
            ' WillOpenForm, because the row is opened in a form of its own.
            MyBase.New("OpenRowInSeparateForm", TableActionOptions.WillOpenForm _
              Or TableActionOptions.AllowedOnDetailForm Or TableActionOptions.AllowedOnAnyAvailableRow)

            Me.FriendlyName = table.FriendlyName + " in eigenem Fenster öffnen"
        End Sub

#End Region

#Region "Action"

        Public Overrides Sub Action(args As TableActionArgs)
            ' Opens the table's master form with the invoking row's primary key.
            ApplicationCompleter.DefaultApplicationCompleter.ShowDatabaseForm(args.Table.MasterForm, args.InvokingPrimaryKey)
        End Sub

#End Region

    End Class
End Namespace
