' Forms the top of the tree. It is built with the service and no parent. It lists the important
' master-form tables directly, followed by one container node that holds the remaining tables.
Imports MiraRex.Configuration

Namespace DataExploration

  ''' <summary>
  ''' This node represents the data exploration tree
  ''' </summary>
  Public Class DataExplorationRootNode
    Inherits TableContainerNodeBase

    Public Overrides Function PopulateChildren() As Boolean
      AddMasterFormTables(True, Me)

      Nodes.Add(New UnimportantMasterFormTableContainerNode)

      Return False
    End Function

    Friend Sub New(ByVal text As String, ByVal service As Service)
      MyBase.new(text)

      MyBase.SetInfo(Nothing, service)
    End Sub

  End Class

End Namespace
