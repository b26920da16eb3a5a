' Base for nodes that list the rows of one master form's table, labelled with the form's friendly
' name. Subclasses load the data and decide for each row, through ShallDisplayRow, whether a
' RowNode is created for it.
Namespace DataExploration

  ''' <summary>
  ''' This node represents a table of data (contains RowNode objects as children)
  ''' </summary>
  Public MustInherit Class TableNodeBase
    Inherits NodeBase

    Private myForm As MasterForm
    Private myHierarchyReference As FieldTypes.ReferenceField

    Protected Friend Sub New(ByVal form As MasterForm)
      MyBase.new(form.FriendlyName)

      myForm = form
      myHierarchyReference = form.Table.FindHierarchyReference
    End Sub

    Protected ReadOnly Property HierarchyReference() As FieldTypes.ReferenceField
      Get
        Return myHierarchyReference
      End Get
    End Property

    Protected Friend Sub PopulateAllRows(ByVal accessor As DataAccessor)
      For Each row As Data.DataRow In accessor.Data.Tables(0).Rows
        ' Only the first table of the loaded data is read. Each row's ID column is cast to Guid,
        ' so a DBNull or empty ID throws an exception.
        If ShallDisplayRow(row) Then Nodes.Add(New RowNode(Form, CType(row("ID"), Guid)))
      Next
    End Sub

    Protected MustOverride Function ShallDisplayRow(ByVal row As Data.DataRow) As Boolean

    Public ReadOnly Property Form() As MasterForm
      Get
        Return myForm
      End Get
    End Property

    Public Overrides ReadOnly Property IsPopulateChildrenExpensive() As Boolean
      Get
        Return True
      End Get
    End Property

  End Class

End Namespace
