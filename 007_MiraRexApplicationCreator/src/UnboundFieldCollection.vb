''' <summary>
''' Field collection keyed by String; it only forwards checkChanges to its base.
''' </summary>
Public Class UnboundFieldCollection
   Inherits MiraRex.Utilities.Collections.UniquePropertyItemsCollection(Of String, Field)

   Public Sub New(ByVal checkChanges As Boolean)
      MyBase.New(checkChanges)
   End Sub
End Class
