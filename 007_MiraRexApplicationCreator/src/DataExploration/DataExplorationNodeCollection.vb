' Holds one node's children and, once the base collection accepts an item, hands the item this
' owner and service through the item's SetInfo.
Imports MiraRex.Utilities.Collections

Namespace DataExploration

  Public Class DataExplorationNodeCollection
    Inherits UniqueReferenceItemsCollection(Of NodeBase)

    Private myParent As NodeBase
    Private myService As Service

    ''' <summary>
    ''' Must run before any Add, otherwise myService is Nothing and the added item's SetInfo throws
    ''' ArgumentNullException.
    ''' </summary>
    Friend Sub SetInfo(ByVal parent As NodeBase, ByVal service As Service)
      If parent Is Nothing Then Throw New ArgumentNullException("parent")
      If service Is Nothing Then Throw New ArgumentNullException("service")

      myParent = parent
      myService = service
    End Sub

    Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As NodeBase) As Boolean
      If MyBase.Validate(targetIndex, item) Then
        item.SetInfo(myParent, myService)
        Return True
      Else
        Return False
      End If
    End Function

  End Class

End Namespace
