Namespace DatabaseDiagrams
  ''' <summary>
  ''' The grid cell of a table node: its column and its row, as TableNodeCollection copies them
  ''' to and from arrays.
  ''' </summary>
  Public Structure Coordinate
    Public Column As Integer
    Public Row As Integer
  End Structure
End Namespace
