' Collection of row restriction expressions built on UniqueReferenceItemsCollection.
Imports MiraRex.Utilities.Collections


Public Class RowRestrictionExpressionCollection
  Inherits UniqueReferenceItemsCollection(Of IRowRestrictionExpression)
End Class
