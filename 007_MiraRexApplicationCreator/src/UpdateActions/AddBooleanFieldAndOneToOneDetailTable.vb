Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.RowBasedBusinessRuleTypes

Namespace UpdateActions
    ''' -----------------------------------------------------------------------------
    ''' Project	 : ApplicationCreator
    ''' Class	 : UpdateActions.AddBooleanFieldAndOneToOneDetailTable
    ''' 
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Add a boolean field and corresponding one-to-one detail table.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Partial Public Class AddBooleanFieldAndOneToOneDetailTable
        Inherits RecursiveUpdateActionBase

        Private myNewDetailTable As Table
        Private myNewBooleanField As BooleanField

        ''' <summary>
        ''' Queues the field and detail-table sub-actions and adds the rule. masterTable and field
        ''' must not be Nothing and detailTableName must not be empty; empty friendly names leave
        ''' the defaults in place.
        ''' </summary>
        Private Sub DoWork(ByVal masterTable As Table, ByVal field As BooleanField, ByVal fieldFriendlyName As String, ByVal detailTableName As String, _
            ByVal detailTableFriendlyName As String)
            If masterTable Is Nothing Then
                Throw New ArgumentNullException("masterTable")
            End If

            If field Is Nothing Then
                Throw New ArgumentNullException("field")
            End If

            If String.IsNullOrEmpty(detailTableName) Then Throw New ArgumentNullException("detailTableName")

            If Not String.IsNullOrEmpty(fieldFriendlyName) Then field.FriendlyName = fieldFriendlyName

            myNewBooleanField = field
            SubActions.Add(New AddField(masterTable, field))

            myNewDetailTable = New Table(detailTableName)

            With myNewDetailTable
                If Not String.IsNullOrEmpty(detailTableFriendlyName) Then .FriendlyName = detailTableFriendlyName
                ' The detail table takes the master's row-volume expectation.
                .ManyRowsExpected = masterTable.ManyRowsExpected
                .MaxUIOperations = Operations.SelectFromAllTables

                ' The detail table's only field added here is a one-to-one reference to the
                ' master. It is indexed and marked as describing the row.
                .Fields.Add(New ReferenceField(masterTable, False, ReferenceField.ReferenceType.OneToOne, True)).CreateIndex(True, True).SetRowDescribing()
            End With

            SubActions.Add(New AddTable(Application, myNewDetailTable))

            ' Permissions are copied only when the master has an edit view. A role that may update
            ' master rows may insert, delete and import detail rows, so the detail row can follow
            ' changes to the boolean field.
            If Not (masterTable.EditView Is Nothing) Then
                For Each permission As RolePermission In masterTable.EditView.Permissions
                    If permission.PermissionSet.Item(Operations.SelectFromAllTables) Then myNewDetailTable.AddEditView.Permissions.Grant(permission.Role, Operations.SelectFromAllTables)
                    If permission.PermissionSet.Item(Operations.UpdateFirstTable) Then _
                        myNewDetailTable.AddEditView.Permissions.Grant(permission.Role, Operations.InsertIntoFirstTable Or Operations.DeleteFromFirstTable _
                            Or Operations.ImportIntoFirstTable)
                    If permission.PermissionSet.Item(Operations.DeleteFromFirstTable) Then myNewDetailTable.AddEditView.Permissions.Grant(permission.Role, Operations.DeleteFromFirstTable)
                Next
            End If

            ' Links the new boolean field to the detail table through a master rule, which is
            ' added only after both sub-actions are queued.
            masterTable.RowBasedBusinessRules.Add(New BooleanFieldDeterminesOneToOneDetailRow(myNewBooleanField, True, myNewDetailTable))
        End Sub

        Public Sub New(ByVal masterTable As Table, ByVal fieldName As String, ByVal fieldFriendlyName As String, ByVal detailTableName As String, ByVal detailTableFriendlyName As String)
            ' masterTable is dereferenced here, before DoWork's null check runs.
            MyBase.New(masterTable.Parent.Parent)

            DoWork(masterTable, New BooleanField(fieldName), fieldFriendlyName, detailTableName, detailTableFriendlyName)
        End Sub

        Public Sub New(ByVal masterTable As Table, ByVal fieldName As String, ByVal detailTableName As String)
            MyBase.New(masterTable.Parent.Parent)

            DoWork(masterTable, New BooleanField(fieldName), Nothing, detailTableName, Nothing)
        End Sub

        Public ReadOnly Property NewBooleanField() As BooleanField
            Get
                Return myNewBooleanField
            End Get
        End Property

        Public ReadOnly Property NewDetailTable() As Table
            Get
                Return myNewDetailTable
            End Get
        End Property
    End Class
End Namespace
