Imports MiraRex.Utilities

''' <summary>Describes an object that is to be versioned.
''' Can be furthermore divided into parts that can be versioned but are versioned all at once.
''' <para>Can be an entire <see cref="ApplicationDescription"/>, a <see cref="DatabaseDefinition"/>, ...
''' but a <see cref="VersioningScope"/> should not been devided into parts (i.e. further versioning-scopes).</para></summary>
Public Class VersioningScope
  Inherits ParentedNamedObject(Of ApplicationDescription)

#Region "Initialization"

  Public Sub New(id As Guid, name As String)
    MyBase.New(name)

    ' An empty Guid is rejected, reported as ArgumentNullException. The ID is the scope's
    ' constant identity and forms part of every bookmark name in Document.
    If id.Equals(Guid.Empty) Then Throw New ArgumentNullException("id")
    myID = id
  End Sub

#End Region

#Region "Public Properties"

  ''' <summary>The unique and constant identifier of this <see cref="VersioningScope"/>.
  ''' The <see cref="VersioningScope"/> may get added to (and gets its 'Parent' set at) a later time.</summary>
  Public ReadOnly Property ID As Guid
    Get
      Return myID
    End Get
  End Property

  ''' <summary>Gets all <see cref="UpdatePackage">UpdatePackages</see> describing the changes to this <see cref="VersioningScope"/>.</summary>
  Public ReadOnly Property UpdatePackages As UpdatePackageCollection
    Get
      Return myUpdatePackages
    End Get
  End Property

#End Region

#Region "Private Fields"

  Private myID As Guid
  ''' <summary>
  ''' Created with checkChanges True. Its InsertItem enforces strictly ascending DefinitionDates.
  ''' </summary>
  Private myUpdatePackages As New UpdatePackageCollection(True)

#End Region

#Region "Private Functions"

  ''' <summary>Returns the package title strings displayed in the Documentation.</summary>
  ''' <param name="baseVersion">Referenced base version of the underlying database (for numbering).</param>
  Private Function GetPackageTitle(package As UpdatePackage, baseVersion As Integer) As Tuple(Of String, String)
    ' For baseVersion 3 the first part reads "<date>: V3 => V4". The date uses the current
    ' culture's default format.
    Return New Tuple(Of String, String)(
      String.Format("{0}: V{1} => V{2}", package.DefinitionDate.ToString(), baseVersion, baseVersion + 1),
      String.Format(" ({0})", HtmlDocumenter.FormatPluralNumber(package.UpdateActions.Count, "UpdateAction", "UpdateActions"))
    )
  End Function

#End Region

#Region "Public Functions"

  ''' <summary>Documents this <see cref="VersioningScope"/> with <paramref name="doc"/>.</summary>
  Public Sub Document(doc As HtmlDocumenter)
    If doc Is Nothing Then Throw New ArgumentNullException("doc")

    doc.IncreaseHeadingLevel()
    doc.Bookmark("VersioningScope_" + ID.ToString)
    doc.Heading(String.Format(Globalization.CultureInfo.InvariantCulture, "{0} ({1} UpdatePackages, {2} UpdateActions)",
                              doc.GetNamedObjectText(Me, False, False), UpdatePackages.Count, UpdatePackages.Sum(Function(package) package.UpdateActions.Count)))
    doc.ParagraphIfNotEmpty(Description)
    doc.Paragraph("ID = " + ID.ToString())

    ' Present an overview of the available UpdatePackages for this VersioningScope:
    If UpdatePackages.Count = 0 Then
      doc.Paragraph("(None)")
    Else
      doc.ListBegin()
      ' Versions are numbered from 1 in collection order, which is ascending by date, so the
      ' first package reads V1 => V2.
      Dim Version As Integer = 1
      For Each Package As UpdatePackage In UpdatePackages
        Dim Title As Tuple(Of String, String) = GetPackageTitle(Package, Version)
        ' This name must equal the bookmark written at the package heading below. The scope ID
        ' keeps names distinct across scopes, and ToBinary of the date keeps them distinct
        ' within a scope, since dates there are unique.
        doc.BookmarkLinkListEntry("UpdatePackage_" + ID.ToString() + "_" + Package.UniquePropertyValue.ToBinary().ToString(), Title.Item1, Title.Item2)
        Version += 1
      Next
      doc.ListEnd()

      ' Document all UpdatePackages:
      doc.IncreaseHeadingLevel()
      ' The counter is reset so the headings number packages exactly like the overview list
      ' above.
      Version = 1
      For Each Package As UpdatePackage In UpdatePackages
        doc.HeadingBegin()
        doc.Bookmark("UpdatePackage_" + ID.ToString() + "_" + Package.UniquePropertyValue.ToBinary().ToString())
        Dim Title As Tuple(Of String, String) = GetPackageTitle(Package, Version)
        doc.Text(Title.Item1 + Title.Item2)
        doc.HeadingEnd()
        If Package.Description.Length > 0 Then doc.Paragraph(Package.Description)

        If Package.UpdateActions.Count = 0 Then
          doc.Paragraph("(None)")
        Else
          doc.TableBegin()
          doc.TableRowBegin()
          doc.TableCell("Type")
          doc.TableCell("CommandTimeoutSeconds")
          doc.TableCell("ExecuteOnFreshInstallation")
          doc.TableCell("Statements")
          doc.TableRowEnd()
          For Each UpdateAction As UpdateActionBase In Package.UpdateActions
            doc.TableRowBegin()
            doc.TableCell(UpdateAction.GetType().Name)
            doc.TableCell(UpdateAction.CommandTimeoutSeconds.ToString())
            doc.TableCell(UpdateAction.ExecuteOnFreshInstallation.ToString())
            ' Reading SqlServerUpdateStatement determines the statement first if it is still
            ' missing.
            doc.TableCell(UpdateAction.SqlServerUpdateStatement)
            doc.TableRowEnd()
          Next
          doc.TableEnd()
        End If
        Version += 1
      Next
      doc.DecreaseHeadingLevel()
    End If

    ' This pairs with the IncreaseHeadingLevel at the start, so both branches leave the heading
    ' level as they found it.
    doc.DecreaseHeadingLevel()
  End Sub

#End Region

End Class
