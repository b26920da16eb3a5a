Namespace TaskPane
    Public Class OpenTableItem
        Inherits TableItemBase

        Public Const NamePrefix As String = "OpenTable"

        Private Sub SetFriendlyName()
            ' Tables that expect many rows are labelled for searching ("suchen"), all others for
            ' opening ("öffnen").
            If Me.Table.ManyRowsExpected Then
                [FriendlyName] = Me.Table.FriendlyName & " suchen"
            Else
                [FriendlyName] = Me.Table.FriendlyName & " öffnen"
            End If
            Description = Table.Description
        End Sub

        Public Sub New(ByVal table As Table)
            MyBase.New(NamePrefix & table.Name, table)
            SetFriendlyName()
        End Sub

        Public Sub New(ByVal tableName As String)
            ' Resolves the table by name in the default application description.
            MyBase.New(NamePrefix & tableName, DefaultObjects.ApplicationDescription.Database.Tables(tableName))
            SetFriendlyName()
        End Sub

        Public Overloads Shared ReadOnly Property MayOffer(ByVal table As Table) As Boolean
            Get
                If table Is Nothing Then Throw New ArgumentNullException("t")
                ' Without a master form there is nothing to open. Otherwise the item is offered
                ' when the user's operations, masked by the table's MaxUIOperations, share a bit
                ' with 3; e.g. user 6 and table 7 give 6 And 7 And 3 = 2, so it is offered.
                If table.MasterForm Is Nothing Then Return False
                'Is only offered if the required permissions are present:
                Return (CInt(table.EditView.Permissions.GetCurrentUserPermissions.Operations) And CInt(table.MaxUIOperations) And 3) <> 0
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property MayOffer() As Boolean
            Get
                Return MayOffer(Me.Table)
            End Get
        End Property

    End Class
End Namespace
