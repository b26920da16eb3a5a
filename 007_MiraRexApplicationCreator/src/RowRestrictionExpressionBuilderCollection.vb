''' <summary>
''' Collection of IRowRestrictionExpressionBuilder instances, adding nothing to its generic base.
''' </summary>
Public Class RowRestrictionExpressionBuilderCollection
  Inherits Utilities.Collections.UniqueReferenceItemsCollection(Of IRowRestrictionExpressionBuilder)

End Class
