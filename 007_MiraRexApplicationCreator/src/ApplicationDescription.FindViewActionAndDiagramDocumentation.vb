' Builds HTML documentation sections for an application description: find-view supplements grouped
' by their runtime type, table actions grouped by type, and database diagrams. The two by-type
' methods write into a documenter supplied by the caller. Each one groups items with LINQ and
' writes a linked index of the groups. It then writes a heading, a first-letter jump list and a
' table for each group. The diagram functions create their own documenter, save a GIF into the
' Content subfolder and return the resulting HTML as a string.
Imports System.Xml.Schema
Imports System.IO
Imports MiraRex.Utilities
Imports System.Text.RegularExpressions
Imports System.Globalization

Partial Public Class ApplicationDescription
   Implements ICheckable

   ''' <summary>
   ''' Raises the heading level twice and lowers it twice at the end, so the caller goes on at the
   ''' level it started with.
   ''' </summary>
   Private Sub DocumentFindViewSupplementsByType(ByVal doc As HtmlDocumenter)
      doc.IncreaseHeadingLevel()
      doc.Bookmark("FindViewSupplementsByType")
      doc.Heading("FindViewSupplements by Type")

      ' Get supplements grouped by type:
      Dim supplementsByType = (From t In Me.Database.Tables Where t.FindView IsNot Nothing
                                                            From s In t.FindView.Supplements
                                                            Select GroupName = s.GetType().FullName,
                                                                   Table = t,
                                                                   Supplement = s,
                                                                   Expression = GetFindViewSupplementExpression(s)
                                                            Group By GroupName
                                                            Into Group, Count()
                                                            Order By GroupName)
      ' The query skips tables with no FindView and groups by full type name, so two supplements
      ' of one class on different tables form one group with Count 2. The query is deferred, so
      ' each loop below runs it again, including the GetFindViewSupplementExpression calls.
      doc.ListBegin()
      For Each supplement In supplementsByType
         ' This bookmark name must match bm in the next loop so the entry links to that group's
         ' heading. N0 uses the current culture, so for example a count of 1234 shows as "1,234"
         ' in English locales.
         doc.BookmarkLinkListEntry("FindViewSupplementType_" & supplement.GroupName, String.Format("{0} ({1:N0})", supplement.GroupName, supplement.Count))
      Next
      doc.ListEnd()

      ' The second increase makes each per-type heading nest under the section heading.
      doc.IncreaseHeadingLevel()

      For Each supplement In supplementsByType
         Dim bm = "FindViewSupplementType_" & supplement.GroupName
         doc.Bookmark(bm)
         doc.Heading(String.Format("{0} ({1:N0})", supplement.GroupName, supplement.Count))

         ' The group's table names go to FirstLetterLinkList here, each row then calls
         ' FirstLetterBookmark, and FirstLetterLinksFinished closes the sequence after the table.
         doc.FirstLetterLinkList(bm, From s In supplement.Group
                                     Select s.Table.Name)
         doc.TableBegin()
         doc.TableRowBegin()
         doc.TableCell("Table")
         doc.TableCell("Supplement")
         doc.TableCell("Criteria Expression Sample")
         doc.TableRowEnd()

         ' Sorting by table name, then by expression, keeps several supplements of one type on the
         ' same table next to each other.
         For Each sample In From s In supplement.Group
                            Order By s.Table.Name, s.Expression
            doc.TableRowBegin()
            doc.TableCellBegin()
            doc.FirstLetterBookmark(sample.Table.Name)
            ' Links to the table's own page under ContentFolderPrefix without passing a bookmark
            ' within that page.
            doc.BookmarkExternalLink(doc.ContentFolderPrefix & sample.Table.Name & ".html", doc.GetNamedObjectText(sample.Table, False, False), Nothing)
            doc.TableCellEnd()
            doc.TableCell(doc.GetNamedObjectText(sample.Supplement, False, False))
            doc.TableCell(sample.Expression)
            doc.TableRowEnd()
         Next
         doc.TableEnd()
         doc.FirstLetterLinksFinished()
      Next

      ' Two decreases undo the two increases made above.
      doc.DecreaseHeadingLevel()
      doc.DecreaseHeadingLevel()

   End Sub

   ''' <summary>
   ''' Follows the same structure as the supplement section, but covers the TableActions of every
   ''' table, with no FindView check.
   ''' </summary>
   Private Sub DocumentTableActionsByType(ByVal doc As HtmlDocumenter)
      doc.IncreaseHeadingLevel()
      doc.Bookmark("TableActionsByType")
      doc.Heading("TableActions by Type")

      ' Get TableActions grouped by type:
      Dim tableActionsByType = (From t In Me.Database.Tables
                                From a In t.TableActions
                                Select GroupName = a.GetType().FullName,
                                       Table = t,
                                       Action = a
                                Group By GroupName
                                Into Group, Count()
                                Order By GroupName)
      doc.ListBegin()
      For Each TableActionGroup In tableActionsByType
         doc.BookmarkLinkListEntry("TableActionType_" & TableActionGroup.GroupName, String.Format("{0} ({1:N0})", TableActionGroup.GroupName, TableActionGroup.Count))
      Next
      doc.ListEnd()

      doc.IncreaseHeadingLevel()

      For Each TableActionGroup In tableActionsByType
         Dim bm = "TableActionType_" & TableActionGroup.GroupName
         doc.Bookmark(bm)
         doc.Heading(String.Format("{0} ({1:N0})", TableActionGroup.GroupName, TableActionGroup.Count))

         doc.FirstLetterLinkList(bm, From r In TableActionGroup.Group
                                     Select r.Table.Name)

         doc.TableBegin()
         doc.TableRowBegin()
         doc.TableCell("Table")
         doc.TableCell("Action")
         doc.TableRowEnd()

         For Each TableAction In From TableActionExample In TableActionGroup.Group
                                 Order By TableActionExample.Table.Name, TableActionExample.Action.Name
            doc.TableRowBegin()
            doc.TableCellBegin()
            doc.FirstLetterBookmark(TableAction.Table.Name)
            doc.BookmarkExternalLink(doc.ContentFolderPrefix & TableAction.Table.Name & ".html", doc.GetNamedObjectText(TableAction.Table, False, False), Nothing)
            doc.TableCellEnd()
            doc.TableCellBegin()
            ' Targets the same table page, but at an anchor named from table and action; for
            ' example, table Orders with action Archive gives "Table_Orders_TableAction_Archive".
            doc.BookmarkExternalLink(doc.ContentFolderPrefix & TableAction.Table.Name & ".html", doc.GetNamedObjectText(TableAction.Action, False, False), "Table_" & TableAction.Table.Name & "_TableAction_" & TableAction.Action.Name)
            doc.TableCellEnd()
            doc.TableRowEnd()
         Next
         doc.TableEnd()
         doc.FirstLetterLinksFinished()
      Next

      doc.DecreaseHeadingLevel()
      doc.DecreaseHeadingLevel()

   End Sub

   ''' <summary>
   ''' The database diagram without infrastructure tables, at the documentation's first heading level.
   ''' </summary>
   Private Function DocumentDatabaseWithoutInfrastructureTablesDiagram(ByVal folderName As String) As String
      Return CreateDatabaseDiagram(1, folderName, Function(t As Table) Not t.IsInfrastructureTable, "WithoutInfrastructureTables", "Database Diagram (without infrastructure tables)")
   End Function

   ''' <summary>
   ''' The database diagram of all tables, at the documentation's first heading level.
   ''' </summary>
   Private Function DocumentDatabaseWithInfrastructureTablesDiagram(ByVal folderName As String) As String
      Return CreateDatabaseDiagram(1, folderName, Nothing, "WithInfrastructureTables", "Database Diagram (full)")
   End Function

   ''' <summary>
   ''' If folderName is null or empty, no diagram or image is made, and the HTML of the empty
   ''' documenter is returned.
   ''' </summary>
   Private Function CreateDatabaseDiagram(ByVal headingLevel As Integer, ByVal folderName As String, ByVal filter As Predicate(Of Table), ByVal diagramFileNameSuffix As String, ByVal heading As String) As String
      Dim doc As New HtmlDocumenter(headingLevel, folderName, False)
      If Not String.IsNullOrEmpty(folderName) Then
         Dim CD As New MiraRex.ApplicationCreator.DatabaseDiagrams.DatabaseDiagram(Me, filter)
         ' For example, database "Shop" with suffix "WithoutInfrastructureTables" gives
         ' "Shop_WithoutInfrastructureTables.gif".
         Dim DiagramFileName = Me.Database.Name
         If Not String.IsNullOrEmpty(diagramFileNameSuffix) Then
            DiagramFileName = DiagramFileName & "_" & diagramFileNameSuffix
         End If
         DiagramFileName = DiagramFileName & ".gif"
         ' The image is saved before Document writes the page that references it, and Using
         ' disposes the bitmap once it is saved.
         Using GifImage = CD.ToBitmap()
            GifImage.Save(IO.Path.Combine(folderName, "Content", DiagramFileName), System.Drawing.Imaging.ImageFormat.Gif)
         End Using
         ' The suffix is appended to the bookmark and map names so both diagrams can appear in one
         ' output without name clashes.
         CD.Document(doc, "DatabaseDiagram" & diagramFileNameSuffix, heading, "DatabaseDiagramMap" & diagramFileNameSuffix, DiagramFileName, "./content/")
         ' When the diagram has no nodes, a notice replaces the layout timing and cost.
         If CD.Nodes.Count = 0 Then
            doc.Paragraph("(no diagram could be created)")
         Else
            If CD.TimedOut Then
               ' The invariant culture keeps the cost format independent of machine locale, so
               ' 12345 always prints as "12,345".
               doc.Paragraph(String.Format(CultureInfo.InvariantCulture, "(Search for optimal layout stopped at {0} with cost {1:N0}.)", CD.Duration, CD.Cost))
            Else
               doc.Paragraph(String.Format(CultureInfo.InvariantCulture, "(Optimal layout found after {0} with cost {1:N0}.)", CD.Duration, CD.Cost))
            End If
         End If
      End If
      Return doc.GetHtml()
   End Function


End Class
