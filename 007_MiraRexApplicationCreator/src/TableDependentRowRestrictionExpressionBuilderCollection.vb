''' <summary>
''' Collection of ITableDependentRowRestrictionExpressionBuilder instances, adding nothing to its
''' generic base.
''' </summary>
Public Class TableDependentRowRestrictionExpressionBuilderCollection
  Inherits Utilities.Collections.UniqueReferenceItemsCollection(Of ITableDependentRowRestrictionExpressionBuilder)

End Class
