Namespace DataExploration

  ''' <summary>
  ''' This class represents a container for one or more tables
  ''' </summary>
  Public MustInherit Class TableContainerNodeBase
    Inherits NodeBase

    ''' <summary>
    ''' If this is attached to a newly created node, the constructor MUST
    ''' call <see cref="SetInfo"/>.
    ''' </summary>
    Protected Friend Sub New(ByVal text As String)
      MyBase.new(text)
    End Sub

    ''' <summary>
    ''' Adds one TopLevelTableNode per master form whose importance matches, whose table allows
    ''' SelectFromAllTables and whose view grants it to the current user. Uses Service, so this node
    ''' must already be bound.
    ''' </summary>
    Protected Friend Sub AddMasterFormTables(ByVal important As Boolean, ByVal parent As NodeBase)
      For Each currentForm As MasterForm In Service.ApplicationDescription.MasterFormsAlphabetically(Not important)
        If Not currentForm.IsImportant = important Then Continue For
        If Not currentForm.Table.MaxUIOperations.HasFlag(Operations.SelectFromAllTables) Then Continue For
        If Not currentForm.View.Permissions.GetCurrentUserPermissions(Service.ApplicationDescription.Roles, Service.RoleMembershipChecker)(Operations.SelectFromAllTables) Then Continue For

        parent.Nodes.Add(New TopLevelTableNode(currentForm))
      Next
    End Sub

  End Class

End Namespace
