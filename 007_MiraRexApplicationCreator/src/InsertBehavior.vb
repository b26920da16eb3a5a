''' <summary>
''' How rows are inserted into a table that is put between a detail table and its master table.
''' </summary>
Public Enum InsertBehavior
    NoDuplicateElimination
    OneRowForEachDetailRow
    OneRowForEachDistinctMasterRow
End Enum
