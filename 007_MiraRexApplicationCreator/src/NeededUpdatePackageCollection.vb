Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.Utilities.Collections

Public Class NeededUpdatePackageCollection
  Inherits UniqueReferenceItemsCollection(Of UpdatePackage)

#Region "Initialization"

  Public Sub New()
  End Sub

#End Region

#Region "Public Functions"

  ''' <summary>Sorts the items of this <see cref="UniqueReferenceItemsCollection(Of UpdatePackage)"/> to the correct order in which
  ''' <see cref="UpdatePackage">UpdatePackages</see> are applicable (in ascending order of the corresponding <see cref="VersioningScope">VersioningScopes</see>' versions).</summary>
  <SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId:="InApplicable")>
  Public Sub SortInApplicableOrder()
    ' Copy all packages to a temporary array for easy sorting:
    Dim Packages(Count - 1) As UpdatePackage
    CopyTo(Packages, 0)

    ' Array.Sort is not stable. This collection does not reject equal dates, so packages sharing
    ' a DefinitionDate may end up in any relative order.
    Array.Sort(Packages, New PackageComparer)

    ' Refill this collection in the correct (ascending) order:
    Clear()
    For Each Package As UpdatePackage In Packages
      ' Every package came from this collection and Clear removed them all, so re-adding meets
      ' no earlier reference.
      Add(Package)
    Next
  End Sub

#End Region

#Region "Private Class PackageComparer"

  ''' <summary>Implements an <see cref="IComparer"/> for the <see cref="UpdatePackage"/> class.</summary>
  Private Class PackageComparer
    Implements IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
      ' Packages are ordered by DefinitionDate alone; the scope a package belongs to plays no
      ' part.
      Return CType(x, UpdatePackage).DefinitionDate.CompareTo(CType(y, UpdatePackage).DefinitionDate)
    End Function

  End Class

#End Region

End Class
