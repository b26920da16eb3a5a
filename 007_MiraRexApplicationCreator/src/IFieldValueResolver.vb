''' <summary>
''' Gives the value that a field takes when rows are duplicated (see RowDuplicator).
''' </summary>
Public Interface IFieldValueResolver
    Default ReadOnly Property FieldValue(ByVal field As Field) As Object
End Interface
