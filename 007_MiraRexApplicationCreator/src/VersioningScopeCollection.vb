' A named collection of versioning scopes that also counts a scope as a duplicate when its ID
' matches. It offers lookup by Guid and renders all scopes and their update packages as HTML.
' Document writes a heading with the scope count and a nested link list with per-scope and total
' package and action counts. It then writes each scope's own documentation and, last, a table of
' every package ordered by date. Links point to bookmarks named VersioningScope_ plus the scope
' ID, and UpdatePackage_ plus the scope ID and a package value.
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.Utilities

Public Class VersioningScopeCollection

  Inherits NamedObjectCollection(Of ApplicationDescription, VersioningScope)

  Public Sub New(ByVal checkChanges As Boolean, ByVal description As ApplicationDescription)
    MyBase.New(checkChanges, description)
  End Sub

  ''' <summary>
  ''' A linear search through the Guid indexer; Nothing from it means absent.
  ''' </summary>
  Public Overloads Function Contains(ByVal id As Guid) As Boolean
    Return Me(id) IsNot Nothing
  End Function

  <SuppressMessage("Microsoft.Design", "CA1043:UseIntegralOrStringArgumentForIndexers")> _
  Default Public Overloads ReadOnly Property Item(ByVal id As Guid) As VersioningScope
    Get
      For Each scope As VersioningScope In Me
        If scope.ID.Equals(id) Then
          Return scope
        End If
      Next
      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Adds an ID check to the base duplicate test, so a scope with a new name but an existing ID is
  ''' still treated as already present.
  ''' </summary>
  Protected Overrides Function ItemExistsAlready(ByVal item As VersioningScope) As Boolean
    If MyBase.ItemExistsAlready(item) Then Return True

    Return Contains(item.ID)
  End Function

  Private Sub DocumentAllUpdatePackagesByDate(ByVal doc As HtmlDocumenter)
    doc.IncreaseHeadingLevel()
    doc.Bookmark("AllUpdatePackagesByDate")
    doc.Heading("All Update Packages by Date")

    doc.TableBegin()
    doc.TableRowBegin()
    doc.TableCell("Date")
    doc.TableCell("Update Actions")
    doc.TableCell("Versioning Scope")
    doc.TableRowEnd()

    ' Flattens every scope's packages into scope/package pairs ordered by definition date, with
    ' ties broken by scope name, so the table interleaves packages from different scopes.
    For Each entry In From Scope As VersioningScope In Me _
        From Package As UpdatePackage In Scope.UpdatePackages _
        Order By Package.DefinitionDate, Scope.Name _
        Select New With {.Scope = Scope, .Package = Package}

      doc.TableRowBegin()

      doc.TableCellBegin()
      ' The bookmark combines the scope ID with the package's unique value, so packages with equal
      ' dates in different scopes still get separate targets.
      doc.BookmarkLink("UpdatePackage_" & entry.Scope.ID.ToString() & "_" & _
                       entry.Package.UniquePropertyValue.ToBinary().ToString(), _
                       entry.Package.DefinitionDate.ToString())
      doc.TableCellEnd()

      doc.TableCell(entry.Package.UpdateActions.Count.ToString("N0"))

      doc.TableCellBegin()
      doc.BookmarkLink("VersioningScope_" & entry.Scope.ID.ToString(), _
                       doc.GetNamedObjectText(entry.Scope, False, False))
      doc.TableCellEnd()

      doc.TableRowEnd()
    Next

    doc.TableEnd()
    doc.DecreaseHeadingLevel()
  End Sub


  Public Sub Document(ByVal doc As HtmlDocumenter)
    doc.IncreaseHeadingLevel()

    doc.Bookmark("VersioningScopes")
    doc.Heading(String.Format(Globalization.CultureInfo.InvariantCulture, _
      "Versioning Scopes ({0})", Me.Count))

    doc.ListBegin()

    ' The first Aggregate sums package counts over all scopes, and the second flattens the
    ' packages and sums their action counts. Example: scopes holding 2 and 3 packages of one
    ' action each give 5 packages and 5 actions.
    doc.ListEntry(String.Format("Update Packages by Versioning Scope ({0}, {1})", _
      HtmlDocumenter.FormatPluralNumber((Aggregate Scope As VersioningScope In Me _
      Into Sum(Scope.UpdatePackages.Count)), "UpdatePackage", "UpdatePackages"), _
      HtmlDocumenter.FormatPluralNumber((Aggregate Scope As VersioningScope In Me _
      From Package As UpdatePackage In Scope.UpdatePackages Into Sum(Package.UpdateActions.Count)), _
      "UpdateAction", "UpdateActions")))

    doc.ListBegin()

    For Each item As VersioningScope In Me
      doc.BookmarkLinkListEntry("VersioningScope_" & item.ID.ToString(), _
        doc.GetNamedObjectText(item, False, False), _
        String.Format(" ({0}, {1})", _
          HtmlDocumenter.FormatPluralNumber(item.UpdatePackages.Count, _
            "UpdatePackage", "UpdatePackages"), _
          HtmlDocumenter.FormatPluralNumber((Aggregate Package _
            As UpdatePackage In item.UpdatePackages Into Sum(Package.UpdateActions.Count)), _
            "UpdateAction", "UpdateActions" _
          )))

    Next

    doc.ListEnd()

    doc.BookmarkLinkListEntry("AllUpdatePackagesByDate", _
      "All Update Packages by Date")
    doc.ListEnd()

    ' Each scope documents itself after the link list and before the by-date table, one heading
    ' level below the collection.
    For Each item As VersioningScope In Me
      item.Document(doc)
    Next

    DocumentAllUpdatePackagesByDate(doc)


    doc.DecreaseHeadingLevel()
  End Sub


End Class
