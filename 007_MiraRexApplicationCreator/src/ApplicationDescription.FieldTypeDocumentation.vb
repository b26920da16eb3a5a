' Writes HTML documentation sections about database fields through an HtmlDocumenter. One section
' groups table fields together with supplement view result fields by CLR type name or by SQL
' Server type name, one lists supplement field views, and one lists supplement view result fields.
' Each method writes a bookmark and heading, then tables whose cells link to a per-table page
' under doc.ContentFolderPrefix. Anchors are built from "Table_" plus the table name, optionally
' "_SupplementFieldView_" and the view name, and "_Field_" plus the field name. Each
' FirstLetterLinkList is followed by per-row FirstLetterBookmark calls and closed by
' FirstLetterLinksFinished.
Imports MiraRex.Configuration
Imports MiraRex.Utilities
Imports System.Linq
Imports System.Drawing
Imports MiraRex.Extensions
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports System.Drawing.Design
Imports MiraRex.DatabaseUpgrader
Imports Microsoft.Msagl.Drawing
Imports System.Web.UI.WebControls
Partial Public Class ApplicationDescription
    Implements ICheckable

#Region "Database"

    Private Sub DocumentFieldOverviewsByType(doc As HtmlDocumenter, bookmark As String, heading As String, bySqlServerType As Boolean)
        ' Flattens plain table fields and supplement view result fields into one shape so both can
        ' be grouped together; plain fields carry Nothing as SupplementFieldView and an empty
        ' SupplementName. Groups are keyed and ordered by GroupName, and Count is the number of
        ' entries in each group.
        Dim groupedFields =
                From info In (From table In Database.Tables From field In table.Fields Select New With {.Field = field, .Table = table, .GroupName = If(bySqlServerType, field.SqlServerTypeName, field.GetType().Name), .SupplementFieldView = CType(Nothing, SupplementFieldView), .SupplementName = ""}).
                                Union(From table In Database.Tables From supplementFieldView In table.SupplementFieldViews From field In supplementFieldView.ResultFields Select New With {.Field = field, .Table = table, .GroupName = If(bySqlServerType, field.SqlServerTypeName, field.GetType().Name), .SupplementFieldView = supplementFieldView, .SupplementName = (supplementFieldView.SelectView.Name)})
                Group By info.GroupName Into Group, Count()
                Order By GroupName

        ' The prefix for each group's anchor; in SQL Server mode a group named "nvarchar" gets the
        ' anchor "FieldsBySqlServerTypenvarchar".
        Dim overviewName As String
        If bySqlServerType Then
            overviewName = "FieldsBySqlServerType"
        Else
            overviewName = "FieldsByType"
        End If
        doc.Bookmark(bookmark)
        doc.Heading(heading)
        ' The first-letter index is only built in SQL Server type mode, and the bookmarks at 39
        ' and the close at 45 test the same flag, so the three calls stay balanced.
        If bySqlServerType Then
            doc.FirstLetterLinkList(overviewName, groupedFields.Select(Function(info) info.GroupName))
        End If
        doc.ListBegin()
        For Each item In groupedFields
            If bySqlServerType Then
                doc.FirstLetterBookmark(item.GroupName)
            End If
            ' Shows the group size with N0 grouping, so 1234 fields appear as "nvarchar (1,234)"
            ' under a culture using commas.
            doc.BookmarkLinkListEntry(overviewName & item.GroupName, $"{item.GroupName} ({item.Count:N0})")
        Next
        doc.ListEnd()
        If bySqlServerType Then
            doc.FirstLetterLinksFinished()
        End If
        ' Per-group detail sections sit one heading level below the overview list and are restored
        ' at 95 after the last group.
        doc.IncreaseHeadingLevel()
        For Each item In groupedFields
            doc.Bookmark(overviewName & item.GroupName)
            doc.Heading($"{item.GroupName} ({item.Count:N0})")
            ' The underscore keeps the anchor for this group's letter list separate from the
            ' group's own bookmark written at 49.
            Dim detailBookmark As String = overviewName & "_" & item.GroupName
            doc.FirstLetterLinkList(detailBookmark, item.Group.Select(Function(info) info.Field.Name))

            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Field")
            doc.TableCell("Table")
            doc.TableCell("IsNullable")
            doc.TableCell("Supplement")
            doc.TableRowEnd()
            ' Rows are sorted by field name, then table, then supplement name, so fields sharing a
            ' name across tables or views appear in a stable order.
            For Each info In item.Group.OrderBy(Function(a) a.Field.Name).ThenBy(Function(a) a.Table.Name).ThenBy(Function(a) a.SupplementName)
                doc.TableRowBegin()
                doc.TableCellBegin()
                doc.FirstLetterBookmark(info.Field.Name)
                ' Plain fields link to an anchor like "Table_Orders_Field_Id", while supplement
                ' result fields include the view, as in
                ' "Table_Orders_SupplementFieldView_V_Field_Id".
                If info.SupplementFieldView Is Nothing Then
                    doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                             doc.GetNamedObjectText(info.Field, False, False),
                                             String.Concat("Table_", info.Table.Name, "_Field_", info.Field.Name))
                Else
                    doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                             doc.GetNamedObjectText(info.Field, False, False),
                                             String.Concat("Table_", info.Table.Name, "_SupplementFieldView_", info.SupplementName, "_Field_", info.Field.Name))
                End If
                doc.TableCellEnd()
                doc.TableCellBegin()
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                         doc.GetNamedObjectText(info.Table, False, False),
                                         Nothing)
                doc.TableCellEnd()
                ' Boolean.ToString writes "True" or "False".
                doc.TableCell(info.Field.IsNullable.ToString())
                ' An empty cell keeps each row at the same four columns as the header.
                If info.SupplementFieldView Is Nothing Then
                    doc.TableCell(String.Empty)
                Else
                    doc.TableCellBegin()
                    doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                             doc.GetNamedObjectText(info.SupplementFieldView.SelectView, False, False),
                                             String.Concat("Table_", info.Table.Name, "_SupplementFieldView_", info.SupplementFieldView.SelectView.Name))
                    doc.TableCellEnd()
                End If
                doc.TableRowEnd()
            Next
            doc.TableEnd()
            doc.FirstLetterLinksFinished()
        Next
        doc.DecreaseHeadingLevel()
    End Sub

    Private Sub DocumentSupplementFieldViews(doc As HtmlDocumenter)
        doc.Bookmark("SupplementFieldViews")
        doc.Heading("Supplement Field Views")

        ' Pairs every table with each of its supplement views, sorted by view name and then table
        ' name. ToList runs the query once for both the Count check and the loop.
        Dim selects =
                (From table In Database.Tables
                 From view In table.SupplementFieldViews
                 Select table, view).
                OrderBy(Function(a) a.view.SelectView.Name).
                ThenBy(Function(a) a.table.Name).
                ToList
        ' With no supplement views anywhere, only "(None)" is written and no table is started.
        If selects.Count = 0 Then
            doc.Paragraph("(None)")
        Else
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("View")
            doc.TableCell("Table")
            doc.TableCell("Result Fields")
            doc.TableRowEnd()
            For Each info In selects
                doc.TableRowBegin()
                doc.TableCellBegin()
                ' The link anchor is the same view anchor used by the Supplement column in the
                ' type overview, so both pages point at one spot.
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.table.Name & ".html",
                                         doc.GetNamedObjectText(info.view.SelectView, False, False),
                                         String.Concat("Table_", info.table.Name, "_SupplementFieldView_", info.view.SelectView.Name))
                doc.TableCellEnd()
                doc.TableCellBegin()
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.table.Name & ".html",
                                         doc.GetNamedObjectText(info.table, False, False),
                                         Nothing)
                doc.TableCellEnd()
                ' Shows only the number of result fields, not their names, in N0 format.
                doc.TableCell(info.view.ResultFields.Count.ToString("N0"))
                doc.TableRowEnd()
            Next
            doc.TableEnd()
        End If
    End Sub

    Private Sub DocumentSupplementFields(doc As HtmlDocumenter, bookmark As String, heading As String, useFriendlyNames As Boolean)
        doc.Bookmark(bookmark)
        ' Computes the display name once per result field with the chosen naming mode, so sort
        ' order, letter index and link text all use the same string. Ties are broken by table name
        ' and then view name.
        Dim allInfo =
                (From table In Database.Tables
                 From view In table.SupplementFieldViews
                 From field In view.ResultFields
                 Select New With {.table = table, .view = view, .resultField = field, .documentationName = doc.GetNamedObjectText(field, useFriendlyNames, False)}).
                OrderBy(Function(a) a.documentationName).
                ThenBy(Function(a) a.table.Name).
                ThenBy(Function(a) a.view.SelectView.Name).
                ToList
        ' The count is added to the heading only when there are entries; 12 fields would give
        ' "{heading} (12)".
        If allInfo.Count = 0 Then
            doc.Heading(heading)
            doc.Paragraph("(None)")
        Else
            doc.Heading($"{heading} ({allInfo.Count:N0})")
            ' The section bookmark doubles as the identifier of its letter-link list.
            doc.FirstLetterLinkList(bookmark, allInfo.Select(Function(info) info.documentationName))
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("ResultField")
            doc.TableCell("Table")
            doc.TableCell("SupplementView")
            doc.TableCell("IsNullable")
            doc.TableCell("Type")
            doc.TableRowEnd()
            For Each item In allInfo
                doc.TableRowBegin()
                doc.TableCellBegin()
                ' Bookmarks are written in the same documentationName order that was fed to the
                ' letter list at 153.
                doc.FirstLetterBookmark(item.documentationName)
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & item.table.Name & ".html",
                                         item.documentationName,
                                         String.Concat("Table_", item.table.Name, "_SupplementFieldView_", item.view.SelectView.Name, "_Field_", item.resultField.Name))
                doc.TableCellEnd()
                doc.TableCellBegin()
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & item.table.Name & ".html",
                                         doc.GetNamedObjectText(item.table, useFriendlyNames, False),
                                         Nothing)
                doc.TableCellEnd()
                doc.TableCellBegin()
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & item.table.Name & ".html",
                                         doc.GetNamedObjectText(item.view.SelectView, useFriendlyNames, False),
                                         String.Concat("Table_", item.table.Name, "_SupplementFieldView_", item.view.SelectView.Name))
                doc.TableCellEnd()
                doc.TableCell(item.resultField.IsNullable.ToString())
                ' The Type column shows the CLR type name of the result field object, not its SQL
                ' Server type name.
                doc.TableCell(item.resultField.GetType().Name)
                doc.TableRowEnd()
            Next
            doc.TableEnd()
            doc.FirstLetterLinksFinished()
        End If
    End Sub

#End Region

End Class
