' Represents one table as a node in a database diagram layout. Each node holds its grid row and
' column, its pixel position and size, and its reference links to other tables in the same frozen
' table set. The constructor collects the reference fields to and from this table, keeping only
' those whose other table is in the set. RecordReferenceNodes then resolves those fields to
' sibling nodes of a TableNodeCollection, and it must run before ComputeMinimalCost, which reads
' the resolved nodes. Row and Column use -1 for an unplaced node, while the pixel properties and
' column bounds accept only zero or more.
Imports MiraRex.Utilities.Collections

Namespace DatabaseDiagrams
  ''' <summary>
  ''' Keyed in a TableNodeCollection by its Table through IUniqueProperty, so there is one node per
  ''' table; the nodes(table) lookups in RecordReferenceNodes depend on that key.
  ''' </summary>
  Public Class TableNode
    Implements IUniqueProperty(Of Table)

#Region " Coordinates"
    ''' <summary>
    ''' Marks a node not yet placed in the grid; Row and Column start at this value, and their
    ''' setters accept it as the lowest allowed value.
    ''' </summary>
    Public Const UnpositionedColumnOrRow As Integer = -1
#End Region

#Region "Unique Property Events"
    Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of Table)) Implements IUniqueProperty(Of Table).UniquePropertyChanging

    Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of Table)) Implements IUniqueProperty(Of Table).OnUniquePropertyChanging
      RaiseEvent UniquePropertyChanging(Me, e)
    End Sub

    Public Event UniquePropertyChanged As EventHandler Implements IUniqueProperty(Of Table).UniquePropertyChanged

    Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs) Implements IUniqueProperty(Of Table).OnUniquePropertyChanged
      RaiseEvent UniquePropertyChanged(Me, e)
    End Sub
#End Region


#Region "Fields"
#Region "Basic"
    Private myTable As Table
    Private myTableSet As ObjectSet(Of Table)
#End Region

#Region "Coordinates"
    Private myRow As Integer = UnpositionedColumnOrRow
    Private myColumn As Integer = UnpositionedColumnOrRow
#End Region

#Region "Position / Size"
    Private myLeft As Integer
    Private myTop As Integer
    Private myWidth As Integer
    Private myHeight As Integer
#End Region

#Region "Row Bounds"
    Private myMinColumn As Integer
    Private myMaxColumn As Integer
#End Region

#Region "References / Parents / Details"
    Private myHasDetailReferences As Boolean
    Private myHasParentReferences As Boolean
    ''' <summary>
    ''' Filled only by RecordReferenceNodes, with one entry per resolved reference, so two reference
    ''' fields to the same table add that table's node twice.
    ''' </summary>
    Private myParentNodes As New List(Of TableNode)
    Private myDetailNodes As New List(Of TableNode)
#End Region

#Region "Coefficients"
    ''' <summary>
    ''' Only stored here; these setters do no range check, and nothing in this class reads the
    ''' values.
    ''' </summary>
    Private myAbsoluteCoefficient As Integer
    Private myLinearCoefficient As Integer
    Private myQuadraticCoefficient As Integer
#End Region

#Region "Cost"
    ''' <summary>
    ''' Written only by ComputeMinimalCost; MinimalTotalCost, by contrast, is set from outside and
    ''' only checked for being zero or more.
    ''' </summary>
    Private myMinimalCost As Integer
    Private myMinimalTotalCost As Integer
#End Region
#End Region


#Region "Constructor"
    Public Sub New(ByVal table As Table, ByVal tableSet As ObjectSet(Of Table))
      MyBase.New()
      If table Is Nothing Then Throw New ArgumentNullException("table")
      If tableSet Is Nothing Then Throw New ArgumentNullException("tableSet")
      myTable = table
      Dim referenceList As New List(Of FieldTypes.ReferenceField)
      myTableSet = tableSet
      myTableSet.Freeze()
      'Detail references
      For Each referenceField As FieldTypes.ReferenceField In myTable.FindDetailReferences(False, True)
        If myTableSet.Contains(referenceField.Parent) Then referenceList.Add(referenceField)
      Next
      myDetailReferences = referenceList.ToArray()
      myHasDetailReferences = (myDetailReferences.Length > 0)
      'Parent references
      myParentReferences = New List(Of FieldTypes.ReferenceField)
      ' System fields are skipped even when they are reference fields. A self-reference is kept in
      ' the list but does not set HasParentReferences, so a table that points only at itself
      ' counts as having no parents.
      For Each field As Field In myTable.Fields
        If Not field.IsSystemField Then
          Dim referenceField As FieldTypes.ReferenceField = TryCast(field, FieldTypes.ReferenceField)
          If referenceField IsNot Nothing AndAlso myTableSet.Contains(referenceField.MasterTable) Then
            myParentReferences.Add(referenceField)
            If referenceField.MasterTable IsNot myTable Then myHasParentReferences = True
          End If
        End If
      Next
    End Sub
#End Region

#Region "Basic Properties"
    ''' <summary>
    ''' The table is the key by which the collection indexes this node.
    ''' </summary>
    Public ReadOnly Property UniquePropertyValue() As Table Implements IUniqueProperty(Of Table).UniquePropertyValue
      Get
        Return myTable
      End Get
    End Property

    Public ReadOnly Property TableSet() As ObjectSet(Of Table)
      Get
        Return myTableSet
      End Get
    End Property

    Private myParentReferences As List(Of FieldTypes.ReferenceField)
    Public ReadOnly Property ParentReferences() As IEnumerable(Of FieldTypes.ReferenceField)
      Get
        Return myParentReferences
      End Get
    End Property

    Public ReadOnly Property HasParentReferences() As Boolean
      Get
        Return myHasParentReferences
      End Get
    End Property

    Public ReadOnly Property HasDetailReferences() As Boolean
      Get
        Return myHasDetailReferences
      End Get
    End Property

    Private myDetailReferences() As FieldTypes.ReferenceField
    Public ReadOnly Property DetailReferences() As IEnumerable(Of FieldTypes.ReferenceField)
      Get
        Return myDetailReferences
      End Get
    End Property
#End Region

#Region "Position and Size"
    Public Property Row() As Integer
      Get
        Return myRow
      End Get
      Set(ByVal Value As Integer)
        ' Values below -1 throw, because -1 already means unplaced.
        If Value < UnpositionedColumnOrRow Then Throw New Utilities.PropertyOutOfRangeException("Row")
        myRow = Value
      End Set
    End Property

    Public Property Column() As Integer
      Get
        Return myColumn
      End Get
      Set(ByVal Value As Integer)
        If Value < UnpositionedColumnOrRow Then Throw New Utilities.PropertyOutOfRangeException("Column")
        myColumn = Value
      End Set
    End Property

    ''' <summary>
    ''' Pixel geometry; each setter rejects negative values.
    ''' </summary>
    Public Property Left() As Integer
      Get
        Return myLeft
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Throw New Utilities.PropertyOutOfRangeException("Left")
        myLeft = Value
      End Set
    End Property

    Public Property Top() As Integer
      Get
        Return myTop
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Throw New Utilities.PropertyOutOfRangeException("Top")
        myTop = Value
      End Set
    End Property

    Public Property Width() As Integer
      Get
        Return myWidth
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Throw New Utilities.PropertyOutOfRangeException("Width")
        myWidth = Value
      End Set
    End Property

    Public Property Height() As Integer
      Get
        Return myHeight
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Throw New Utilities.PropertyOutOfRangeException("Height")
        myHeight = Value
      End Set
    End Property

    Public ReadOnly Property Right() As Integer
      Get
        Return Left + Width
      End Get
    End Property

    Public ReadOnly Property Bottom() As Integer
      Get
        Return myTop + myHeight
      End Get
    End Property

    ''' <summary>
    ''' Uses integer division: top 10 and height 25 give 10 + 12 = 22.
    ''' </summary>
    Public ReadOnly Property VerticalMiddle() As Integer
      Get
        Return myTop + myHeight \ 2
      End Get
    End Property
#End Region

#Region "Row Boundaries"
    ''' <summary>
    ''' Only stored and checked for being zero or more; nothing here enforces MinColumn &lt;=
    ''' MaxColumn or ties either bound to Column.
    ''' </summary>
    Public Property MinColumn() As Integer
      Get
        Return myMinColumn
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then Throw New Utilities.PropertyOutOfRangeException("MinColumn")
        myMinColumn = value
      End Set
    End Property

    Public Property MaxColumn() As Integer
      Get
        Return myMaxColumn
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then Throw New Utilities.PropertyOutOfRangeException("MaxColumn")
        myMaxColumn = value
      End Set
    End Property
#End Region

#Region "Reference Nodes"
    ''' <summary>
    ''' References to tables linked by parent table references
    ''' </summary>
    ''' <remarks>The reference node is only recorded if the related table is contained in the given nodes
    ''' and if the reference is not a reference of a table to itself.</remarks>
    Public Sub RecordReferenceNodes(ByVal nodes As TableNodeCollection)
      'Parents
      For Each referenceField As FieldTypes.ReferenceField In myParentReferences
        ' Self-references are skipped so a node is never its own parent or detail, and a table
        ' with no node in the collection yields Nothing and is skipped. The lists are appended to
        ' and never cleared, so a second call adds every link again.
        If referenceField.MasterTable IsNot referenceField.Parent Then
          Dim node As TableNode = nodes(referenceField.MasterTable)
          If node IsNot Nothing Then myParentNodes.Add(node)
        End If
      Next
      'Details
      For Each referenceField As FieldTypes.ReferenceField In myDetailReferences
        ' For a detail reference the other end is the referencing table, so the lookup uses Parent
        ' rather than MasterTable.
        If referenceField.MasterTable IsNot referenceField.Parent Then
          Dim node As TableNode = nodes(referenceField.Parent)
          If node IsNot Nothing Then myDetailNodes.Add(node)
        End If
      Next
    End Sub

    Public ReadOnly Property ParentNodes() As IEnumerable(Of TableNode)
      Get
        Return myParentNodes
      End Get
    End Property

    ''' <summary>
    ''' Counts resolved references, not distinct parent tables.
    ''' </summary>
    Public ReadOnly Property ParentCount() As Integer
      Get
        Return myParentNodes.Count
      End Get
    End Property

    Public ReadOnly Property DetailCount() As Integer
      Get
        Return myDetailNodes.Count
      End Get
    End Property

    Public ReadOnly Property DetailNodes() As IEnumerable(Of TableNode)
      Get
        Return myDetailNodes
      End Get
    End Property
#End Region

#Region "Coefficients"
    Public Property AbsoluteCoefficient() As Integer
      Set(ByVal value As Integer)
        myAbsoluteCoefficient = value
      End Set
      Get
        Return myAbsoluteCoefficient
      End Get
    End Property

    Public Property LinearCoefficient() As Integer
      Set(ByVal value As Integer)
        myLinearCoefficient = value
      End Set
      Get
        Return myLinearCoefficient
      End Get
    End Property

    Public Property QuadraticCoefficient() As Integer
      Set(ByVal value As Integer)
        myQuadraticCoefficient = value
      End Set
      Get
        Return myQuadraticCoefficient
      End Get
    End Property
#End Region

#Region "Cost"
    Public ReadOnly Property MinimalCost() As Integer
      Get
        Return myMinimalCost
      End Get
    End Property

    ''' <summary>
    ''' Computes the best possible horizontal position for this node.
    ''' </summary>
    ''' <remarks>Algorithm only considers the position of 
    ''' direct detail nodes and thus yields this node's perfect position only if its detail nodes are
    ''' already perfectly positioned.</remarks>
    Public Sub ComputeMinimalCost()
      ' Uses myDetailNodes, so RecordReferenceNodes must have run first; without it the cost stays
      ' 0. Only details already placed in a row (Row 0 or more) are counted.
      myMinimalCost = 0
      ' The check uses the detail references found by the constructor, not the resolved nodes;
      ' with references but no placed detail nodes the dictionary stays empty and the cost stays
      ' 0.
      If HasDetailReferences Then
        ' Maps each detail column to the number of placed details in it.
        Dim detailColumnCounters As New Dictionary(Of Integer, Integer)
        For Each detailNode As TableNode In myDetailNodes
          If detailNode.Row >= 0 Then
            If detailColumnCounters.ContainsKey(detailNode.Column) Then
              detailColumnCounters(detailNode.Column) += 1
            Else
              detailColumnCounters.Add(detailNode.Column, 1)
            End If
          End If
        Next
        ' The n details sharing a column are costed as if spread symmetrically at vertical offsets
        ' 1-n, 3-n, ..., n-1, each adding x² + y², where y is the column distance. Example: this
        ' node in column 2 with three details in column 4 gives x = -2, 0, 2 and y = 2, so the
        ' cost is 8 + 4 + 8 = 20. A single detail in the same column costs 0.
        For Each detailColumn As Integer In detailColumnCounters.Keys
          Dim detailCount As Integer = detailColumnCounters(detailColumn)
          Dim min As Integer = 1 - detailCount
          Dim max As Integer = detailCount - 1
          For distance As Integer = 0 To max
            Dim x As Integer = min + 2 * distance
            Dim y As Integer = detailColumn - Column
            myMinimalCost += x * x + y * y
          Next
        Next
      End If
    End Sub

    Public Property MinimalTotalCost() As Integer
      Get
        Return myMinimalTotalCost
      End Get
      Set(ByVal value As Integer)
        If value < 0 Then Throw New Utilities.PropertyOutOfRangeException("MinimalTotalCost")
        myMinimalTotalCost = value
      End Set
    End Property
#End Region

#Region "Cloning"
    Public Function Clone() As TableNode
      ' The new node recomputes its references in the constructor but starts with empty parent and
      ' detail node lists and with zero geometry, coefficients and costs.
      Return New TableNode(UniquePropertyValue, TableSet) With {.Column = Column, .Row = Row}
    End Function
#End Region

  End Class

End Namespace
