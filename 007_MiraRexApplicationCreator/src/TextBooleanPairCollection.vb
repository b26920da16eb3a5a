Imports MiraRex.Utilities.Collections

''' <summary>
''' The entries of a checkable list, unique by their text.
''' </summary>
Public Class TextBooleanPairCollection
    Inherits UniquePropertyItemsCollection(Of String, TextBooleanPair)

    Public Sub New(ByVal checkChanges As Boolean)
        MyBase.New(checkChanges)
    End Sub

End Class
