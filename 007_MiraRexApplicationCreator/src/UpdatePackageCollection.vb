' Keeps update packages strictly ascending by DefinitionDate: each insertion through InsertItem is
' checked against both neighbours before the base collection stores it.
Imports MiraRex.Utilities.Collections

Public Class UpdatePackageCollection
  Inherits UniquePropertyItemsCollection(Of DateTime, UpdatePackage)

#Region "Initialization"

  Public Sub New(checkChanges As Boolean)
    MyBase.New(checkChanges)
  End Sub

#End Region

#Region "Protected Functions"

  Protected Overrides Sub InsertItem(index As Integer, item As UpdatePackage)
    If index > 0 AndAlso item.DefinitionDate <= Me(index - 1).DefinitionDate Then
      Throw New InvalidOperationException("DefinitionDates must be in order.")
    End If
    ' Example: between packages dated Jan 1 and Jan 3, inserting Jan 2 passes, but Jan 1 or Jan 3
    ' throws.
    If index < Count AndAlso item.DefinitionDate >= Me(index).DefinitionDate Then
      Throw New InvalidOperationException("DefinitionDates must be in order.")
    End If

    MyBase.InsertItem(index, item)
  End Sub

#End Region

End Class
