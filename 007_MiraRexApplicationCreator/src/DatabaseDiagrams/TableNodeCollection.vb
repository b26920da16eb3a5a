' Holds a diagram's TableNodes, keyed by table, and runs whole-diagram layout steps on them.
' RecordReferenceNodes links every node to its parent and detail nodes, and those links must exist
' before AlignLeft or AlignRight. Both align methods make repeated passes over the selected nodes
' until no column changes. The coordinate copy methods pair nodes with array slots by collection
' order, so a layout can be saved and restored.
Namespace DatabaseDiagrams
Public Class TableNodeCollection
  Inherits Utilities.Collections.UniquePropertyItemsCollection(Of Table, TableNode)

  ''' <summary>
  ''' Creates a new TableNodeCollection
  ''' </summary>
  ''' <param name="checkChanges">Indicates whether the collection should check for changes.</param>
  Public Sub New(ByVal checkChanges As Boolean)
    MyBase.New(checkChanges)
  End Sub

#Region "Coordinates"
  ''' <summary>
  ''' Returns the largest Column plus one; the result starts at 0, so an empty collection or
  ''' all-unplaced nodes give 1. Columns 0, 3 and 1 give 4.
  ''' </summary>
  Public Function TotalColumns() As Integer
    Dim result As Integer
    For Each node As TableNode In Me
      If node.Column > result Then result = node.Column
    Next
    Return result + 1
  End Function

  Public Function TotalRows() As Integer
    Dim result As Integer
    For Each node As TableNode In Me
      If node.Row > result Then result = node.Row
    Next
    Return result + 1
  End Function
#End Region

#Region "Cloning"
  Public Function Clone() As TableNodeCollection
    ' The cloned nodes have no parent or detail links; call RecordReferenceNodes on the result
    ' before aligning it.
    Dim result As New TableNodeCollection(CheckChanges)
    For Each node As TableNode In Me
      result.Add(node.Clone)
    Next
    Return result
  End Function
#End Region

#Region "AlignLeft / AlignRight"
  Public Function GetRightmostParentColumn(ByVal node As TableNode) As Integer
    If node Is Nothing Then Throw New ArgumentNullException("node")
    ' Stays -1 when the node has no parents, which makes AlignLeft put the node in column 0.
    Dim result As Integer = -1
    For Each parentNode As TableNode In node.ParentNodes
      If parentNode.Column > result Then result = parentNode.Column
    Next
    Return result
  End Function

  Public Function GetLeftmostDetailColumn(ByVal node As TableNode, ByVal rightmostValue As Integer) As Integer
    If node Is Nothing Then Throw New ArgumentNullException("node")
    Dim result As Integer = rightmostValue
    For Each detailNode As TableNode In node.DetailNodes
      ' Unplaced details (column -1) are ignored; when no detail is placed, the caller's value
      ' comes back unchanged.
      If detailNode.Column >= 0 AndAlso detailNode.Column < result Then result = detailNode.Column
    Next
    Return result
  End Function

  Public Sub AlignLeft(ByVal condition As NodeCondition)
    Dim nodes As New List(Of TableNode)
    Dim reloop As Boolean
    For Each node As TableNode In Me
      If condition(node) Then
        nodes.Add(node)
        node.Column = 0
      End If
    Next

    ' Pushes each selected node one column right of its rightmost parent until a pass changes
    ' nothing; this ends only if the parent links form no cycle. Unselected nodes keep their
    ' column but still count as parents. Example: A has no parents, B is under A, and C is under A
    ' and B, giving columns 0, 1 and 2.
    Do
      reloop = False
      For Each node As TableNode In nodes
        Dim value As Integer = GetRightmostParentColumn(node) + 1
        If value > node.Column Then
          node.Column = value
          reloop = True
        End If
      Next
    Loop While reloop = True
  End Sub

  Public Sub AlignLeft()
    AlignLeft(Function(node As TableNode) As Boolean
                Return True
              End Function)
  End Sub

  Public Sub AlignRight(ByVal condition As NodeCondition)
    ' Taken before any node moves, so the selected nodes start in the current last column.
    Dim columnCount As Integer = Me.TotalColumns()
    Dim nodes As New List(Of TableNode)
    Dim reloop As Boolean
    For Each node As TableNode In Me
      If condition(node) Then
        nodes.Add(node)
        node.Column = columnCount - 1
      End If
    Next

    ' Pulls each selected node one column left of its leftmost placed detail until stable; a node
    ' without placed details stays in the last column.
    Do
      reloop = False
      For Each node As TableNode In nodes
        Dim value As Integer = GetLeftmostDetailColumn(node, columnCount) - 1
        If value < node.Column Then
          node.Column = value
          reloop = True
        End If
      Next
    Loop While reloop = True
  End Sub

  Public Sub AlignRight()
    AlignRight(Function(node As TableNode) As Boolean
                 Return True
               End Function)
  End Sub
#End Region

#Region "Reference Nodes"
  ''' <summary>
  ''' Call once, after all nodes are added, because lookups find only nodes already in the
  ''' collection and each call appends the links again.
  ''' </summary>
  Public Sub RecordReferenceNodes()
    For Each node As TableNode In Me
      node.RecordReferenceNodes(Me)
    Next
  End Sub
#End Region

#Region "Import/Export to coordinates"
  ''' <summary>
  ''' The target must have at least Count elements; slot i receives the node at index i.
  ''' </summary>
  Public Sub CopyCoordinatesToArray(ByVal target As Coordinate())
    For i As Integer = 0 To Me.Count - 1
      Dim node As TableNode = Me(i)
      With target(i)
        .Column = node.Column
        .Row = node.Row
      End With
    Next
  End Sub

  Public Sub CopyCoordinatesFromArray(ByVal source As Coordinate())
    For i As Integer = 0 To Me.Count - 1
      Dim node As TableNode = Me(i)
      With source(i)
        node.Row = .Row
        node.Column = .Column
      End With
    Next
  End Sub
#End Region

  ''' <summary>
  ''' Chooses which nodes AlignLeft or AlignRight move; nodes it rejects keep their column.
  ''' </summary>
  Public Delegate Function NodeCondition(ByVal node As TableNode) As Boolean

End Class

End Namespace
