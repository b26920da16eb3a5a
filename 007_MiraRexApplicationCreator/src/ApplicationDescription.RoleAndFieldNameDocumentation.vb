' Produces HTML documentation sections for an ApplicationDescription: per-role permission pages
' with table-permission diagrams and tables, and overviews of every field across tables and
' supplement field views. DocumentPermissionsByRole has GetRoleDiagramHtml render each role's two
' diagram fragments, optionally in parallel, and collects them in concurrent dictionaries keyed by
' role. It then writes them out in role-name order, together with table and procedure permission
' tables. DocumentFieldOverviewsByName merges ordinary and supplement fields into one sorted,
' linked table. Heading levels are raised and lowered in matched pairs, so the caller's level is
' restored afterwards.
Imports MiraRex.Configuration
Imports System.IO
Imports MiraRex.Utilities
Imports System.Globalization
Imports Microsoft.Msagl.Drawing
Imports MiraRex.ApplicationCreator.DatabaseDiagrams

Partial Public Class ApplicationDescription
  Implements ICheckable

  ''' <summary>
  ''' Builds one role's diagram as a standalone HTML fragment on a fresh documenter. When
  ''' diagramFolderName is null or empty, nothing is drawn or saved, and the fragment holds no added
  ''' content.
  ''' </summary>
  Private Function GetRoleDiagramHtml(headingLevel As Integer, 
                                      role As Role, 
                                      includeInfrastructureTables As Boolean, 
                                      diagramFolderName As String) As String

    Dim doc = New HtmlDocumenter(headingLevel, diagramFolderName, True)

    If Not String.IsNullOrEmpty(diagramFolderName) Then

      Dim diagram As DatabaseDiagram
      ' The full variant passes no table filter. The stripped variant passes a predicate that
      ' keeps only non-infrastructure tables.
      If includeInfrastructureTables Then

        diagram = New DatabaseDiagram(Me, Nothing, role)
      Else
        diagram = New DatabaseDiagram(Me, Function(table) Not table.IsInfrastructureTable, role)
      End If

      Const figureTypeName = "RolePermissions"

      ' For role "Admin" without infrastructure tables, the map name is
      ' "RolePermissions_Admin_Stripped" and the image is "<database
      ' name>_RolePermissions_Admin_Stripped.gif". These map names are the same strings that
      ' DocumentPermissionsByRole links to for each role's two diagram entries.
      Dim diagramMapName = figureTypeName & "_" & role.Name
      If includeInfrastructureTables Then
        diagramMapName &= "_Full"
      Else
        diagramMapName &= "_Stripped"
      End If
      Dim imageFileName = Database.Name & "_" & diagramMapName & ".gif"

      ' The bitmap is disposed as soon as the GIF has been written into the diagram folder.
      Using b = diagram.ToBitmap()
        b.Save(IO.Path.Combine(diagramFolderName, imageFileName), System.Drawing.Imaging.ImageFormat.Gif)
      End Using

      Dim friendlyFigureTypeName As String
      If includeInfrastructureTables Then
        friendlyFigureTypeName = "Table Permissions Diagram (full)"
      Else
        friendlyFigureTypeName = "Table Permissions Diagram (without infrastructure tables)"
      End If
      diagram.Document(doc, diagramMapName, friendlyFigureTypeName, "DatabaseDiagramMap" & diagramMapName, imageFileName, "./content/")

      ' A diagram with zero nodes gets a placeholder note. Otherwise the note says whether the
      ' layout search timed out. The cost is shown with invariant-culture grouping and no
      ' decimals, so 12345.6 appears as "12,346".
      If diagram.Nodes.Count = 0 Then
        doc.Paragraph("(no diagram could be created)")
      Else
        If diagram.TimedOut Then
          doc.Paragraph(String.Format(CultureInfo.InvariantCulture, "(Search for optimal layout stopped at {0} with cost {1:N0}.)", diagram.Duration, diagram.Cost))
        Else
          doc.Paragraph(String.Format(CultureInfo.InvariantCulture, "(Optimal layout found after {0} with cost {1:N0}.)", diagram.Duration, diagram.Cost))
        End If
      End If
    End If

    Return doc.GetHtml()

  End Function

  ''' <summary>
  ''' Writes the "Permissions by Role" section: a linked index of roles, then for each role its two
  ''' diagrams, a table-permission grid and a procedure-permission grid.
  ''' </summary>
  Private Sub DocumentPermissionsByRole(doc As HtmlDocumenter, multithreaded As Boolean, diagramFolderName As String)

    doc.IncreaseHeadingLevel()

    doc.Bookmark("PermissionsByRole")

    doc.Heading("Permissions by Role")

    doc.ListBegin()
    For Each role In Me.RolesByName
      doc.BookmarkLinkListEntry("RolePermission_" & role.Name, doc.GetNamedObjectText(role, False, True))
    Next
    doc.ListEnd()

    doc.IncreaseHeadingLevel()

    If Roles.Count > 0 Then

      ' The ST dictionary holds each role's stripped diagram fragment and the MT dictionary its
      ' full one. They are concurrent because the loop body may run on several threads at once.
      Dim documentedPermissionByRoleNameST As New System.Collections.Concurrent.ConcurrentDictionary(Of Role, String)
      Dim documentedPermissionByRoleNameMT As New System.Collections.Concurrent.ConcurrentDictionary(Of Role, String)

      Dim options As New System.Threading.Tasks.ParallelOptions
      ' A value of -1 places no limit on parallelism, while 1 processes the ranges one after
      ' another.
      If multithreaded Then
        options.MaxDegreeOfParallelism = -1
      Else
        options.MaxDegreeOfParallelism = 1
      End If

      ' A range size of 1 gives every role index its own range; for three roles the ranges are
      ' (0,1), (1,2) and (2,3). As a result, each documenter pair only ever receives one role's
      ' diagrams.
      System.Threading.Tasks.Parallel.ForEach _
      (System.Collections.Concurrent.Partitioner.Create(0, Roles.Count, 1),
       options,
       Sub(indexRange, loopState, index)
         Dim docST As New HtmlDocumenter(doc.HeadingLevel, doc.Folder, True)
         Dim docMT As New HtmlDocumenter(doc.HeadingLevel, doc.Folder, True)
         For i = indexRange.Item1 To indexRange.Item2 - 1
           Dim role = RolesByName(i)
           ' Both fragments are rendered at heading level 3, regardless of the shared documenter's
           ' current level.
           docST.WriteHtml(GetRoleDiagramHtml(3, role, False, diagramFolderName))
           docMT.WriteHtml(GetRoleDiagramHtml(3, role, True, diagramFolderName))
           documentedPermissionByRoleNameST(role) = docST.GetHtml()
           documentedPermissionByRoleNameMT(role) = docMT.GetHtml()
         Next
       End Sub)

      ' The output is assembled sequentially in name order, so the page layout does not depend on
      ' how the parallel work was scheduled.
      For Each role In Me.RolesByName

        doc.Bookmark("RolePermission_" & role.Name)
        doc.Heading(doc.GetNamedObjectText(role, False, True))
        doc.ListBegin()
        ' The first two entries target the diagram map names built in GetRoleDiagramHtml, and the
        ' last two target the bookmarks written further down for this role.
        doc.BookmarkLinkListEntry("RolePermissions_" & role.Name & "_Stripped", "Table Permissions Diagram (without infrastructure tables)")
        doc.BookmarkLinkListEntry("RolePermissions_" & role.Name & "_Full", "Table Permissions Diagram (full)")
        doc.BookmarkLinkListEntry("RolePermission_" & role.Name & "_Tables", "Table Permissions")
        doc.BookmarkLinkListEntry("RolePermission_" & role.Name & "_Procedures", "Procedure Permissions")

        doc.ListEnd()

        doc.IncreaseHeadingLevel()

        doc.WriteHtml(documentedPermissionByRoleNameST(role))
        doc.WriteHtml(documentedPermissionByRoleNameMT(role))

        Dim bookmark = "RolePermission_" & role.Name & "_Tables"

        doc.Bookmark(bookmark)

        doc.Heading("Table Permissions")

        ' FirstLetterLinkList opens a letter index, each row adds a FirstLetterBookmark, and
        ' FirstLetterLinksFinished closes the index after the table.
        doc.FirstLetterLinkList(bookmark, Database.Tables.Select(Function(t) t.Name))

        doc.TableBegin()
        doc.TableRowBegin()
        doc.TableCell("Table")
        doc.TableCell("Select")
        doc.TableCell("Insert")
        doc.TableCell("Update")
        doc.TableCell("Delete")
        doc.TableCell("Import")
        doc.TableRowEnd()

        For Each table In Database.Tables.OrderBy(Function(t) t.Name)

          doc.TableRowBegin()
          doc.TableCellBegin()
          doc.FirstLetterBookmark(table.Name)

          doc.Bookmark("RolePermission_Role_" & role.Name & "_Table_" & table.Name)

          doc.BookmarkExternalLinkBegin(doc.ContentFolderPrefix & table.Name & ".html", Nothing)
          doc.NamedObject(table, False, False)
          doc.BookmarkLinkEnd()

          doc.TableCellEnd()


          ' A table without an edit view, or whose edit view has no permission entry for this
          ' role, gets five "-" cells, matching the five operation columns of the header.
          If table.EditView IsNot Nothing AndAlso table.EditView.Permissions(role) IsNot Nothing Then

            Dim permission = table.EditView.Permissions(role)
            ' Select uses its own restriction, insert, update and delete use their additional
            ' restrictions, and import is documented without a restriction.
            table.DocumentPermission(doc, permission, Operations.SelectFromAllTables, permission.SelectRestriction)
            table.DocumentPermission(doc, permission, Operations.InsertIntoFirstTable, permission.AdditionalInsertRestriction)
            table.DocumentPermission(doc, permission, Operations.UpdateFirstTable, permission.AdditionalUpdateRestriction)
            table.DocumentPermission(doc, permission, Operations.DeleteFromFirstTable, permission.AdditionalDeleteRestriction)
            table.DocumentPermission(doc, permission, Operations.ImportIntoFirstTable, Nothing)

          Else

            For opIndex = 1 To 5
              doc.TableCell("-")
            Next

          End If

          doc.TableRowEnd()

        Next

        doc.TableEnd()

        doc.FirstLetterLinksFinished()

        bookmark = "RolePermission_" & role.Name & "_Procedures"

        doc.Bookmark(bookmark)

        doc.Heading("Procedure Permissions")

        doc.FirstLetterLinkList(bookmark, Database.Procedures.Select(Function(p) p.Name))

        doc.TableBegin()
        doc.TableRowBegin()
        doc.TableCell("Permission")
        doc.TableCell("Procedure")
        doc.TableRowEnd()

        For Each procedure In Database.Procedures.GetItemsSortedByUniqueProperty

          doc.TableRowBegin()
          doc.TableCellBegin()
          doc.FirstLetterBookmark(procedure.Name)

          Dim rp = procedure.Permissions(role)

          ' The single Permission column shows "X" only when the procedure has an entry for this
          ' role with SelectFromAllTables set. A missing entry shows "-".
          If rp Is Nothing OrElse Not rp.PermissionSet(Operations.SelectFromAllTables) Then
            doc.Text("-")
          Else
            doc.Text("X")
          End If

          doc.TableCellEnd()
          doc.TableCellBegin()
          doc.BookmarkLink("Procedure_" & procedure.Name, doc.GetNamedObjectText(procedure, False, False))
          doc.TableCellEnd()
          doc.TableRowEnd()

        Next

        doc.TableEnd()

        doc.FirstLetterLinksFinished()

        doc.DecreaseHeadingLevel()

      Next

    End If

    doc.DecreaseHeadingLevel()

    doc.DecreaseHeadingLevel()

  End Sub

  ''' <summary>
  ''' Writes one table listing every field, keyed by field name or by friendly name, with links into
  ''' each table's content page.
  ''' </summary>
  Private Sub DocumentFieldOverviewsByName(doc As HtmlDocumenter,
                             bookmark As String,
                             heading As String,
                             byFriendlyName As Boolean)

    ' Plain table fields carry no supplement view and an empty supplement name. Result fields of
    ' each supplement field view are tagged with their owning table and the name of the view's
    ' SelectView.
    Dim fieldInfos = Database.Tables _
      .SelectMany(Function(Table) Table.Fields, Function(Table, Field) New With {.Field = Field, .Table = Table, .SupplementFieldView = CType(Nothing, SupplementFieldView), .SupplementName = String.Empty}) _
      .Union _
      (Database.Tables.SelectMany(Function(Table) Table.SupplementFieldViews, Function(Table, SupplementFieldView) New With {.Table = Table, .SupplementFieldView = SupplementFieldView}) _
       .SelectMany(Function(a) a.SupplementFieldView.ResultFields, Function(a, Field) New With {.Field = Field, .Table = a.Table, .SupplementFieldView = a.SupplementFieldView, .SupplementName = a.SupplementFieldView.SelectView.Name}))

    ' Rows are sorted by field, then table, then supplement name. Because an empty string sorts
    ' first, a plain field comes before supplement entries that share its field and table names.
    If byFriendlyName Then
      fieldInfos = fieldInfos.OrderBy(Function(fieldInfo) fieldInfo.Field.FriendlyName).ThenBy(Function(fieldInfo) fieldInfo.Table.FriendlyName).ThenBy(Function(fieldInfo) fieldInfo.SupplementName)
    Else
      fieldInfos = fieldInfos.OrderBy(Function(fieldInfo) fieldInfo.Field.Name).ThenBy(Function(fieldInfo) fieldInfo.Table.Name).ThenBy(Function(fieldInfo) fieldInfo.SupplementName)
    End If

    doc.Bookmark(bookmark)
    doc.Heading(heading)

    ' The index texts are the same strings that each row later passes to FirstLetterBookmark, so
    ' the letter links find their targets.
    doc.FirstLetterLinkList(bookmark, fieldInfos.Select(Function(fieldInfo) doc.GetNamedObjectText(fieldInfo.Field, byFriendlyName, False)))

    doc.TableBegin()
    doc.TableRowBegin()
    doc.TableCell("Field")
    doc.TableCell("Table")
    doc.TableCell("IsNullable")
    doc.TableCell("FieldType")
    doc.TableCell("Supplement")
    doc.TableRowEnd()

    For Each fieldInfo In fieldInfos

      doc.TableRowBegin()
      doc.TableCellBegin()

      Dim text As String = doc.GetNamedObjectText(fieldInfo.Field, byFriendlyName, False)

      doc.FirstLetterBookmark(text)

      ' The anchors differ by origin; for example "Table_Orders_Field_Id" for a plain field and
      ' "Table_Orders_SupplementFieldView_V_Field_Id" for a field of supplement view V.
      If fieldInfo.SupplementFieldView Is Nothing Then

        doc.BookmarkExternalLink(doc.ContentFolderPrefix & fieldInfo.Table.Name & ".html", text, "Table_" & fieldInfo.Table.Name & "_Field_" & fieldInfo.Field.Name)

      Else

        doc.BookmarkExternalLink(doc.ContentFolderPrefix & fieldInfo.Table.Name & ".html", text, "Table_" & fieldInfo.Table.Name & "_SupplementFieldView_" & fieldInfo.SupplementName & "_Field_" & fieldInfo.Field.Name)

      End If

      doc.TableCellEnd()

      doc.TableCellBegin()
      doc.BookmarkExternalLink(doc.ContentFolderPrefix & fieldInfo.Table.Name & ".html", doc.GetNamedObjectText(fieldInfo.Table, byFriendlyName, False), Nothing)
      doc.TableCellEnd()

      doc.TableCell(fieldInfo.Field.IsNullable.ToString)

      ' The FieldType column shows the runtime class name of the field object, not its SQL type.
      doc.TableCell(fieldInfo.Field.GetType.Name)

      If fieldInfo.SupplementFieldView Is Nothing Then

        doc.TableCell(String.Empty)

      Else

        doc.TableCellBegin()
        doc.BookmarkExternalLink(doc.ContentFolderPrefix & fieldInfo.Table.Name & ".html", doc.GetNamedObjectText(fieldInfo.SupplementFieldView.SelectView, byFriendlyName, False), "Table_" & fieldInfo.Table.Name & "_SupplementFieldView_" & fieldInfo.SupplementFieldView.SelectView.Name)
        doc.TableCellEnd()

      End If

      doc.TableRowEnd()

    Next

    doc.TableEnd()

    doc.FirstLetterLinksFinished()

  End Sub

  ''' <summary>
  ''' Returns a type grouping key for a field. With bySqlServerType set, any bracketed parameters
  ''' are removed, so "decimal(18, 2)" becomes "decimal", "nvarchar (50)" becomes "nvarchar", and
  ''' "int" stays "int". Otherwise the key is the full CLR type name of the field object.
  ''' </summary>
  Private Shared Function GetFieldDocumentationByTypeGroup(field As Field, bySqlServerType As Boolean) As String

    If bySqlServerType Then

      Dim t = field.SqlServerTypeName
      Dim openBracketPosition = t.IndexOf("("c)
      If openBracketPosition < 0 Then
        Return t
      Else
        Return t.Substring(0, openBracketPosition).Trim
      End If

    Else

      Return field.GetType.FullName

    End If

  End Function
End Class
