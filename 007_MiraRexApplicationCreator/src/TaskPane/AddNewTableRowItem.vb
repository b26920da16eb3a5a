Namespace TaskPane
    Public Class AddNewTableRowItem
        Inherits TableItemBase

        ''' <summary>
        ''' Prepended to the table name to build the item name, e.g. "AddNewTableRowOrders" for a
        ''' table named Orders.
        ''' </summary>
        Public Const NamePrefix As String = "AddNewTableRow"

        Private Sub SetFriendlyName()
            ' The German suffix means "create", so the link reads as creating a record in that
            ' table.
            [FriendlyName] = Me.Table.FriendlyName & " anlegen"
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
                If table.MasterForm Is Nothing Then Return False
                ' True only if the table has a master form and the InsertIntoFirstTable bit is set
                ' both in the current user's permitted operations and in the table's
                ' MaxUIOperations.
                Return (CInt(table.EditView.Permissions.GetCurrentUserPermissions.Operations) And CInt(table.MaxUIOperations) And Operations.InsertIntoFirstTable) = Operations.InsertIntoFirstTable
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property MayOffer() As Boolean
            Get
                Return MayOffer(Me.Table)
            End Get
        End Property
    End Class
End Namespace
