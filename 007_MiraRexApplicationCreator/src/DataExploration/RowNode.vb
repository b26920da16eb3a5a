' Represents one record of a master form, identified by its Guid key. When the node is attached to
' a parent, it builds its display text from the table's row description, leaving out a field if
' the parent is a detail table. Expanding the node walks the table's detail references and adds a
' detail table node for each one the current user may read that yields rows. CouldHaveChildren
' applies the same filter but stops at the first match without loading any rows.
Namespace DataExploration

  ''' <summary>
  ''' This node represents a row of data (in the database sense)
  ''' </summary>
  Public Class RowNode
    Inherits NodeBase

    ''' <summary>
    ''' Under a DetailTableNode, the parent's Reference field is returned and passed to
    ''' RowDescription as the field to skip; under any other parent, nothing is skipped.
    ''' </summary>
    Private Function FieldToSkip() As Field
      If TypeOf Parent Is DetailTableNode Then
        Return CType(Parent, DetailTableNode).Reference
      Else
        Return Nothing
      End If
    End Function

    Private myForm As MasterForm
    Private myPrimaryKey As Guid
    Friend Sub New(ByVal form As MasterForm, ByVal primaryKey As Guid)
      MyBase.new(String.Empty)

      If form Is Nothing Then Throw New ArgumentNullException("form")
      If primaryKey.Equals(Guid.Empty) Then Throw New ArgumentNullException("primaryKey")

      myForm = form
      myPrimaryKey = primaryKey
    End Sub

    Public ReadOnly Property Form() As MasterForm
      Get
        Return myForm
      End Get
    End Property

    Public ReadOnly Property PrimaryKey() As Guid
      Get
        Return myPrimaryKey
      End Get
    End Property

    Public Overrides Function PopulateChildren() As Boolean
      '1. Add the detail tables
      For Each reference As FieldTypes.ReferenceField In myForm.Table.FindDetailReferences(True)
        If reference.ExplorationStyle <> FieldTypes.ReferenceField.DataExplorationStyle.Suppress AndAlso
           reference.DetailView IsNot Nothing AndAlso
           Not reference.Parent.HasRowSequenceField AndAlso
           reference.DetailView.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables) AndAlso
           reference.Parent.MaxUIOperations.HasFlag(Operations.SelectFromAllTables) Then
          Dim parentForm As MasterForm = reference.Parent.MasterForm
          If parentForm IsNot Nothing Then
            Dim detailNode As New DetailTableNode(parentForm, reference)
            ' The probe is attached first because its child collection only gets a service through
            ' SetInfo. The probe and its rows are then discarded, and a fresh, unpopulated node is
            ' added only when the probe found at least one row.
            detailNode.SetInfo(Me, Service)
            detailNode.PopulateChildren()
            If detailNode.Nodes.Count > 0 Then Nodes.Add(New DetailTableNode(parentForm, reference))
          End If
        End If
      Next

      Return False
    End Function

    Friend Overrides Sub SetInfo(ByVal parent As NodeBase, ByVal service As Service)
      MyBase.SetInfo(parent, service)

      ' Text is set here rather than in the constructor because FieldToSkip reads Parent, which is
      ' only known once the node is attached.
      Text = myForm.Table.RowDescription(myPrimaryKey, FieldToSkip)
    End Sub

    Public Overrides ReadOnly Property CouldHaveChildren() As Boolean
      Get
        For Each reference As FieldTypes.ReferenceField In myForm.Table.FindDetailReferences(True)
          If reference.ExplorationStyle <> FieldTypes.ReferenceField.DataExplorationStyle.Suppress AndAlso
             reference.DetailView IsNot Nothing AndAlso
             Not reference.Parent.HasRowSequenceField AndAlso
             reference.DetailView.Permissions.GetCurrentUserPermissions()(Operations.SelectFromAllTables) AndAlso
             reference.Parent.MaxUIOperations.HasFlag(Operations.SelectFromAllTables) Then
            Dim parentForm As MasterForm = reference.Parent.MasterForm
            If parentForm IsNot Nothing Then Return True
          End If
        Next

        Return False
      End Get
    End Property

    Public Overrides ReadOnly Property IsPopulateChildrenExpensive() As Boolean
      Get
        Return True
      End Get
    End Property

  End Class

End Namespace
