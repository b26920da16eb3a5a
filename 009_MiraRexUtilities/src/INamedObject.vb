''' <summary>
''' Implemented by objects that have a name, unique among its siblings, a name to show to users and a description.
''' </summary>
Public Interface INamedObject
    Inherits Collections.IUniqueProperty(Of String)

    ''' <summary>The (technical) name of the object</summary>
    Property Name() As String

    ''' <summary>The name shown to users</summary>
    Property FriendlyName() As String

    ''' <summary>A text describing the object</summary>
    Property Description() As String

End Interface
