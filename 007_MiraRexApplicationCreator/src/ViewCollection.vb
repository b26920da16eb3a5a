Public Class ViewCollection
    Inherits MiraRex.ApplicationCreator.DatabaseBoundCollection(Of MiraRex.ApplicationCreator.View)

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As DatabaseDefinition)
        MyBase.New(checkChanges, parent)
    End Sub

    ''' <summary>
    ''' Creates a View with the given select-only flag, adds it and returns the result of the
    ''' base Add.
    ''' </summary>
    Public Overloads Function Add(ByVal viewName As String, ByVal selectOnly As Boolean) As View
        Return MyBase.Add(New View(viewName, selectOnly))
    End Function
End Class
