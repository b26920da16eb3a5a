Option Infer On 

Imports MiraRex.ApplicationCreator.FieldTypes
Namespace DataExploration
    ' <summary>
    ' Represents a table through a one-to-many reference.
    ' </summary>
    Partial Public Class DetailTableNode
        Inherits TableNodeBase

        ' <summary>
        ' Creates a new instance.
        ' </summary>
        ' <param name="form">The MasterForm this node belongs to.</param>
        ' <param name="reference">The reference defining the linking between a row in the master table and a set of rows in the detail table.</param>
        ' <remarks>An ArgumentException is thrown if Reference is not defined in the Master Form's table.</remarks>
        ' <remarks>An ArgumentNullException is thrown if reference is nothing.</remarks>
        Friend Sub New(ByVal form As MasterForm, ByVal reference As ReferenceField)
            MyBase.New(form)
            If reference Is Nothing Then
                Throw New ArgumentNullException("reference")
            End If
            ' The reference must be a field of the form's own table, compared by object identity.
            If reference.Parent Is form.Table Then
                myReference = reference
                ' The reference name is appended only when it differs from the master table's
                ' name. This lets several references to the same table be told apart.
                If reference.FriendlyName <> reference.MasterTable.FriendlyName Then
                    Me.Text &= " (" & reference.FriendlyName & ")"
                End If
            Else
                Throw New ArgumentException("form and reference must refer to the same table.")
            End If
        End Sub

        ' <summary>
        ' Returns True if the specified DataRow shall be included in the detail view.
        ' </summary>
        ' <param name="row">The DataRow to be considered. This must be a DataRow of this row's Form's
        ' Table.</param>
        ' <returns>Returns True if row shall be displayed.</returns>
        ' <remarks>Rows are only displayed if no HierarchyReference is set, if this node's Reference is the
        ' HierarchyReference or if the row's [[HierarchyReference]] is Nothing.</remarks>
        Protected Overrides Function ShallDisplayRow(row As System.Data.DataRow) As Boolean
            ' A row is shown if there is no hierarchy reference, if this node is the hierarchy
            ' node, or if the row's hierarchy column is DBNull, which makes it a top-level row.
            Return Me.HierarchyReference Is Nothing OrElse _
                Me.Reference Is Me.HierarchyReference OrElse _
                Convert.IsDBNull(row(Me.HierarchyReference.Name))
        End Function

        ' <summary>
        ' Populates all child rows of this node.
        ' </summary>
        ' <returns>Returns False.</returns>
        Public Overrides Function PopulateChildren() As Boolean
            ' Detail rows are filtered by the parent node's key. The parent must be a RowNode, or
            ' the cast throws.
            Dim accessor = New DataAccessor(Me.Service.DBFactory, myReference.DetailView, myReference)
            ' Rows are added only when the load returns at least one row.
            If accessor.LoadData(False, CType(Me.Parent, RowNode).PrimaryKey) > 0 Then
                Me.PopulateAllRows(accessor)
            End If
            Return False
        End Function

        ' <summary>
        ' Returns the Reference being the basis for this Node.
        ' </summary>
        ReadOnly Property Reference() As ReferenceField
            <DebuggerStepThrough()> _
            Get
                Return myReference
            End Get
        End Property

    End Class

End Namespace
