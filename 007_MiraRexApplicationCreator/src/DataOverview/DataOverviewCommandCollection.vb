' A collection of data overview commands, each unique by a String property; checkChanges goes
' unchanged to the base.
Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

Namespace DataOverview
Public Class DataOverviewCommandCollection
    Inherits UniquePropertyItemsCollection(Of String, IDataOverviewCommand)

    Public Sub New(ByVal checkChanges As Boolean)
        MyBase.New(checkChanges)
    End Sub

End Class
End Namespace
