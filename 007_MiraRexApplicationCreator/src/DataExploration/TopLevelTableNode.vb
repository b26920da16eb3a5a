' Lists the rows of one master form as top-level records. Normally these are all rows read through
' the edit view; for tables that expect many rows, they are only the keys supplied by
' FindPrimaryKeys handlers.
Namespace DataExploration

  ''' <summary>
  ''' This node represents exactly one "big" table like "Adressen"
  ''' </summary>
  Public Class TopLevelTableNode
    Inherits TableNodeBase

    Friend Sub New(ByVal form As MasterForm)
      MyBase.New(form)
    End Sub

    Protected Overrides Function ShallDisplayRow(ByVal row As DataRow) As Boolean
      ' Shows only rows whose hierarchy reference column is DBNull; when the table has no
      ' hierarchy reference, every row is shown.
      Return HierarchyReference Is Nothing OrElse Convert.IsDBNull(row(HierarchyReference.Name))
    End Function

    Public Overrides Function PopulateChildren() As Boolean
      Dim accessor As New DataAccessor(Service.DBFactory, Form.Table.EditView)
      If Form.Table.ManyRowsExpected Then
        Dim e As New Service.FindPrimaryKeysEventArgs(Form.Table)
        Service.OnFindPrimaryKeys(e)
        If e.KeysFound Then
          For Each key As Guid In e.Keys
            Nodes.Add(New RowNode(Form, key))
          Next

          Return True
        End If

        If e.NewRowRequested Then
          Throw New NotImplementedException
        End If
      Else
        If accessor.LoadData > 0 Then PopulateAllRows(accessor)
      End If

      Return False
    End Function

  End Class

End Namespace
