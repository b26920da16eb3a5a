''' <summary>
''' Searches for a primary key described by SearchPrimaryKeyArgs and returns it as a Guid.
''' </summary>
Public Interface IPrimaryKeySearcher
    Function SearchPrimaryKey(ByVal args As SearchPrimaryKeyArgs) As Guid
End Interface
