' Generates HTML documentation for an application description, plus a few pieces of generated VB
' source. GetDocumentation builds one main page through a single HtmlDocumenter. The page has a
' header, a table of contents made of bookmark links, and sections handed off to roles,
' procedures, options and versioning scopes, and each table also gets its own page in a Content
' subfolder. GenerateDocumentation and SaveHtmlUserManual resolve a folder under My Documents and
' write only when MayGenerateDocumentation passes. The heading level is shared state: in
' GetDocumentation and DocumentRowDescriptionFormattersByType each IncreaseHeadingLevel is paired
' with a DecreaseHeadingLevel.
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Reflection
Imports MiraRex.Configuration
Imports MiraRex.Utilities
Imports System.Threading.Tasks

Partial Public Class ApplicationDescription
  Implements ICheckable

  ''' <summary>
  ''' Returns the main page as an HTML string and writes one page per table into folderName\Content
  ''' as a side effect. When folderName is Nothing or empty, the two diagram sections are skipped,
  ''' but table pages still go to a relative "Content" folder.
  ''' </summary>
  Public Function GetDocumentation(multithreaded As Boolean, folderName As String) As String

    Dim doc = New HtmlDocumenter(Me.Name, Nothing, False)

    ' If() turns a Nothing folderName into an empty string, so Path.Combine yields just "Content",
    ' which resolves against the process's current directory.
    Dim contentFolder = System.IO.Path.Combine(If(folderName, String.Empty), "Content")
    If Not Directory.Exists(contentFolder) Then Directory.CreateDirectory(contentFolder)

    doc.Heading(Name)
    doc.Paragraph($"(c) {DateTime.Today.Year.ToString} Fabrikam Consulting Ltd. All rights reserved.")
    doc.Paragraph(Now.ToString)

    doc.ListBegin()
    doc.SettingListEntry(NameOf(Me.TaskPaneEnabled), Me.TaskPaneEnabled)
    If Me.InformationalWebsite Is Nothing Then
      doc.ListEntry("No informational website defined.")
    Else
      doc.ListEntryBegin()
      doc.Text($"{NameOf(Me.InformationalWebsite)} = ")
      doc.Link(Me.InformationalWebsite)
      doc.ListEntryEnd()
    End If
    doc.ListEnd()

    ' The table-of-contents heading goes one level deeper than the title and then returns, so the
    ' sections that follow start at the title's level again.
    doc.IncreaseHeadingLevel()
    doc.Heading("Table of Contents")
    doc.DecreaseHeadingLevel()

    doc.ListBegin()
    doc.BookmarkLinkListEntry("Roles", "Roles")
    ' These entries appear only when a folder is given, matching the condition under which the
    ' diagram HTML is produced further down.
    If Not String.IsNullOrEmpty(folderName) Then
      doc.BookmarkLinkListEntry("DatabaseDiagramWithoutInfrastructureTables", "Database Diagram (without infrastructure tables)")
      doc.BookmarkLinkListEntry("DatabaseDiagramWithInfrastructureTables", "Database Diagram (full)")
    End If
    doc.ListEntry("Tables")
    doc.ListBegin()
    doc.BookmarkLinkListEntry("TablesByName", "Tables by Name")
    doc.BookmarkLinkListEntry("TablesByFriendlyName", "Tables by Friendly Name")
    doc.BookmarkLinkListEntry("TablesByType", "Tables by Type")
    doc.ListEnd()
    doc.ListEntry("Global Table Objects References")
    doc.ListBegin()
    doc.BookmarkLinkListEntry("FieldBasedBusinessRulesByType", "FieldBasedBusinessRules by Type")
    doc.BookmarkLinkListEntry("RowValidatorsByType", "RowValidators by Type")
    doc.BookmarkLinkListEntry("RowBasedBusinessRulesByType", "RowBasedBusinessRules by Type")
    doc.BookmarkLinkListEntry("RuntimeCalculatorsByType", "RuntimeCalculators by Type")
    doc.BookmarkLinkListEntry("FindViewSupplementsByType", "FindViewSupplements by Type")
    doc.BookmarkLinkListEntry("TableActionsByType", "TableActions by Type")
    doc.BookmarkLinkListEntry("RowDescriptionFormattersByType", "RowDescriptionFormatters By Type")
    doc.ListEnd()
    doc.ListEntry("Global Fields References")
    doc.ListBegin()
    doc.BookmarkLinkListEntry("FieldsByName", "Fields by Name")
    doc.BookmarkLinkListEntry("FieldsByFriendlyName", "Fields by Friendly Name")
    doc.BookmarkLinkListEntry("FieldsByType", "Fields by Type")
    doc.BookmarkLinkListEntry("FieldsBySqlServerType", "Fields by SQL Server Type")
    doc.BookmarkLinkListEntry("SupplementFieldViews", "Supplement Field Views")
    doc.BookmarkLinkListEntry("SupplementFieldsByName", "Supplement Fields by Name")
    doc.BookmarkLinkListEntry("SupplementFieldsByFriendlyName", "Supplement Fields by Friendly Name")
    doc.BookmarkLinkListEntry("SupplementFieldsByType", "Supplement Fields by Type")
    doc.BookmarkLinkListEntry("SupplementFieldsBySqlServerType", "Supplement Fields by SQL Server Type")
    doc.BookmarkLinkListEntry("DynamicFieldSupplementsByType", "Dynamic Field Supplements by Type")
    doc.ListEnd()
    doc.ListEntry("Procedures")
    doc.ListBegin()
    doc.BookmarkLinkListEntry("ProceduresByName", "Procedures by Name")
    doc.BookmarkLinkListEntry("ProceduresByFriendlyName", "Procedures by Friendly Name")
    doc.BookmarkLinkListEntry("ProceduresByUsage", "Procedures by Usage")
    doc.BookmarkLinkListEntry("ProceduresByType", "Procedures by Type")
    doc.BookmarkLinkListEntry("ProceduresByRealizationOrder", "Procedures by Realization Order")
    doc.BookmarkLinkListEntry("ToolsProcedures", "Tools Procedures")
    doc.BookmarkLinkListEntry("ReportProcedures", "Report Procedures")
    doc.BookmarkLinkListEntry("ProcedurePermissionOverview", "Procedure Permissions Overview")
    doc.ListEnd()
    doc.ListEntry("Global Procedure Parameters References")
    doc.ListBegin()
    doc.BookmarkLinkListEntry("ProcedureParametersByName", "Procedure Parameters by Name")
    doc.BookmarkLinkListEntry("ProcedureParametersByFriendlyName", "Procedure Parameters by Friendly Name")
    doc.BookmarkLinkListEntry("ProcedureParametersByTemplateType", "Procedure Parameters by Template Type")
    doc.BookmarkLinkListEntry("ProcedureParametersBySqlServerType", "Procedure Parameters by SQL Server Type")
    doc.ListEnd()
    doc.BookmarkLinkListEntry("HintsByType", "Hints by Type")
    doc.BookmarkLinkListEntry("PermissionsByRole", "Permissions by Role")
    doc.BookmarkLinkListEntry("Options", "Options")
    doc.BookmarkLinkListEntry("VersioningScopes", "Versioning Scopes")
    doc.ListEnd()

    Me.Roles.Document(doc)

    Dim databaseDiagramDocumenter = DirectCast(Nothing, String)
    Dim databaseDiagramWithInfrastructureDocumenter = DirectCast(Nothing, String)

    ' -1 lets Parallel.Invoke run both diagram builders at once with no limit, while 1 runs them
    ' one after another. Each lambda writes its own local, so they share no state, and both locals
    ' are final once Invoke returns.
    Dim parallelOptions = New System.Threading.Tasks.ParallelOptions()
    If multithreaded Then
      parallelOptions.MaxDegreeOfParallelism = -1
    Else
      parallelOptions.MaxDegreeOfParallelism = 1
    End If
    Parallel.Invoke(
     parallelOptions,
      Sub()
        If Not String.IsNullOrEmpty(folderName) Then databaseDiagramDocumenter = DocumentDatabaseWithoutInfrastructureTablesDiagram(folderName)
      End Sub,
      Sub()
        If Not String.IsNullOrEmpty(folderName) Then databaseDiagramWithInfrastructureDocumenter = DocumentDatabaseWithInfrastructureTablesDiagram(folderName)
      End Sub)

    ' The diagrams are written in a fixed order after the parallel work ends, so the page layout
    ' does not depend on which builder finishes first.
    doc.WriteHtml(databaseDiagramDocumenter)
    doc.WriteHtml(databaseDiagramWithInfrastructureDocumenter)

    ' This level stays raised for all three table listings. Tables by Friendly Name and Tables by
    ' Type add one more level, which is dropped before the per-table pages are written.
    doc.IncreaseHeadingLevel()

    doc.Bookmark("TablesByName")
    doc.Heading(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Tables by Name ({0})", Me.Database.Tables.Count))
    ' Each listing follows the same sequence: FirstLetterLinkList receives the names,
    ' FirstLetterBookmark is called for each entry in sorted order, and FirstLetterLinksFinished
    ' closes the listing.
    doc.FirstLetterLinkList("TablesByName", Me.Database.Tables.Select(Function(table) table.Name))
    doc.ListBegin()
    For Each currentTable In Me.Database.Tables.OrderBy(Function(table) table.Name)
      doc.FirstLetterBookmark(currentTable.Name)
      ' The link target uses the same table-name-plus-.html file name that the page loop below
      ' writes into contentFolder.
      doc.BookmarkExternalLinkListEntry($"{doc.ContentFolderPrefix}{currentTable.Name}.html", doc.GetNamedObjectText(currentTable, False, False), Nothing)
    Next
    doc.ListEnd()
    doc.FirstLetterLinksFinished()

    doc.IncreaseHeadingLevel()
    doc.Bookmark("TablesByFriendlyName")
    doc.Heading("Tables by Friendly Name")
    doc.FirstLetterLinkList("TablesByFriendlyName", Me.Database.Tables.Select(Function(t) t.FriendlyName))
    doc.ListBegin()
    ' The order here comes from TablesInFriendlyNameOrder on the tables' parent rather than from
    ' an OrderBy in this method.
    For Each table In Me.Database.Tables.Parent.TablesInFriendlyNameOrder()
      doc.FirstLetterBookmark(table.FriendlyName)
      doc.BookmarkExternalLinkListEntry($"{doc.ContentFolderPrefix}{table.Name}.html", doc.GetNamedObjectText(table, True, False), Nothing)
    Next
    doc.ListEnd()
    doc.FirstLetterLinksFinished()

    doc.Bookmark("TablesByType")
    doc.Heading("Tables by Type")
    ' Groups tables by the full name of their runtime type and keeps a per-group count. For
    ' example, three tables of one class and one of another produce two groups, with counts 3 and
    ' 1.
    Dim groupsByType = Me.Database.Tables.GroupBy(Function(t) t.GetType().FullName, Function(FullName, a) New With {.FullName = FullName, .Group = a, .Count = a.Count()})
    ' This query is deferred, so both For Each loops below re-run the grouping and sorting. Both
    ' passes see the same order as long as the table collection is not changed in between.
    Dim orderedGroupsByType = groupsByType.OrderBy(Function(a) a.FullName)
    doc.ListBegin()
    For Each group In orderedGroupsByType
      doc.BookmarkLinkListEntry($"TableType_{group.FullName}", $"{group.FullName} ({group.Count:N0})")
    Next
    doc.ListEnd()
    doc.IncreaseHeadingLevel()
    For Each group In orderedGroupsByType
      Const bookmarkPrefix As String = "TableType_"
      Dim bookmark = $"{bookmarkPrefix}{group.FullName}"
      doc.Bookmark(bookmark)
      doc.Heading($"{group.FullName} ({group.Count:N0})")
      doc.FirstLetterLinkList(bookmark, group.Group.Select(Function(t) t.Name))
      doc.ListBegin()
      For Each table In group.Group.OrderBy(Function(t) t.Name)
        doc.FirstLetterBookmark(table.Name)
        doc.BookmarkExternalLinkListEntry($"{doc.ContentFolderPrefix}{table.Name}.html", doc.GetNamedObjectText(table, False, False), Nothing)
      Next
      doc.ListEnd()
      doc.FirstLetterLinksFinished()
    Next
    doc.DecreaseHeadingLevel()

    doc.DecreaseHeadingLevel()

    For Each currentTable In Me.Database.Tables.OrderBy(Function(table) table.Name)
      ' Each table gets its own documenter. Finish must run before GetHtml, the same sequence the
      ' main page uses at the end of this method.
      Dim tableDoc = New HtmlDocumenter(currentTable.Name, $"content", True)
      currentTable.Document(tableDoc, multithreaded, contentFolder)
      tableDoc.Finish()
      Dim fileName = System.IO.Path.Combine(contentFolder, currentTable.Name & ".html")

      ' Passing False to StreamWriter overwrites any existing page. Encoding.UTF8 writes a
      ' byte-order mark at the start of the file.
      Using stream = New System.IO.StreamWriter(fileName, False, System.Text.Encoding.UTF8)
        stream.Write(tableDoc.GetHtml())
      End Using
    Next

    doc.DecreaseHeadingLevel()

    doc.IncreaseHeadingLevel() ' Begin of Table Object References
    doc.Heading("Global Table Objects References")
    DocumentFieldBasedBusinessRulesByType(doc)
    DocumentRowValidatorsByType(doc)
    DocumentRowBasedBusinessRulesByType(doc)
    DocumentRuntimeCalculatorsByType(doc)
    DocumentFindViewSupplementsByType(doc)
    DocumentTableActionsByType(doc)
    DocumentRowDescriptionFormattersByType(doc)
    doc.DecreaseHeadingLevel()

    Me.DocumentFieldOverviews(doc)

    Me.Database.Procedures.Document(doc)

    Me.DocumentHintsByType(doc)
    ' Permissions also receive the content folder and the threading flag, so they can write extra
    ' files and choose how to run in the same way the table pages do.
    Me.DocumentPermissionsByRole(doc, multithreaded, contentFolder)

    doc.IncreaseHeadingLevel()
    doc.Bookmark("Options")
    doc.Heading("Options")
    doc.ListBegin()
    doc.BookmarkLinkListEntry("GeneralOptions", "General Options")
    doc.BookmarkLinkListEntry("UserOptions", "User Options")
    doc.ListEnd()
    Me.GeneralOptions.Document(doc, "GeneralOptions", "General Options")
    Me.UserOptions.Document(doc, "UserOptions", "User Options")
    Me.VersioningScopes.Document(doc)
    doc.DecreaseHeadingLevel()

    doc.Paragraph("(End of Documentation)")
    ' Closes the main document before its HTML is read, mirroring the per-table pages.
    doc.Finish()
    Return doc.GetHtml()
  End Function

  ''' <summary>
  ''' Lists tables grouped by the full type name of their RowDescriptionFormatter. It first writes
  ''' an index of group links, then one section per group with a two-column table: a link to the
  ''' table page and the formatter's public properties. Every table must have a formatter set,
  ''' because GetType is called on it directly.
  ''' </summary>
  Private Sub DocumentRowDescriptionFormattersByType(doc As HtmlDocumenter)
    Const ObjectTypeBookmarkPrefix As String = "RowDescriptionFormatterType_"

    doc.IncreaseHeadingLevel()
    doc.Bookmark($"RowDescriptionFormattersByType")
    doc.Heading("RowDescriptionFormatters by Type")
    ' Sorting by GroupName makes the link index and the section order match. The query is
    ' enumerated once for each of the two loops.
    Dim groups = Me.Database.Tables.Select(Function(Table) New With {.GroupName = Table.RowDescriptionFormatter.GetType.FullName, .Table = Table}).GroupBy(Function(a) a.GroupName, Function(GroupName, a) New With {.GroupName = GroupName, .Group = a, .Count = a.Count()}).OrderBy(Function(a) a.GroupName)
    doc.ListBegin()
    For Each group In groups
      doc.BookmarkLinkListEntry($"{ObjectTypeBookmarkPrefix}{group.GroupName}", $"{group.GroupName} ({group.Count:N0})")
    Next
    doc.ListEnd()
    doc.IncreaseHeadingLevel()
    For Each group In groups
      Dim bookmark = $"{ObjectTypeBookmarkPrefix}{group.GroupName}"
      doc.Bookmark(bookmark)
      doc.Heading($"{group.GroupName} ({group.Count:N0})")
      doc.FirstLetterLinkList(bookmark, group.Group.Select(Function(r) r.Table.Name))
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Table")
      doc.TableCell("Settings")
      doc.TableRowEnd()

      For Each member In group.Group.OrderBy(Function(r) r.Table.Name)
        doc.TableRowBegin()
        doc.TableCellBegin()
        doc.FirstLetterBookmark(member.Table.Name)
        doc.BookmarkExternalLink($"{doc.ContentFolderPrefix}{member.Table.Name}.html", doc.GetNamedObjectText(member.Table, False, False), Nothing)
        doc.TableCellEnd()
        doc.TableCellBegin()
        doc.DocumentPublicProperties(member.Table.RowDescriptionFormatter, True)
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
  ''' Writes the main page to a file named after the database in the documentation root. The root
  ''' folder itself, not the file path, is passed to GetDocumentation, so Content and the diagrams
  ''' land beside that file.
  ''' </summary>
  Private Sub GenerateDocumentation(multithreaded As Boolean, launch As Boolean, subfolderName As String)
    Dim rootPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Fabrikam Application Creator Documentation")
    If Not String.IsNullOrEmpty(subfolderName) Then rootPath = System.IO.Path.Combine(rootPath, subfolderName)

    ' The permission check runs before any directory is created, so an environment that is not
    ' allowed leaves no folders behind.
    If Not ApplicationDescription.MayGenerateDocumentation Then Return
    If Not System.IO.Directory.Exists(rootPath) Then System.IO.Directory.CreateDirectory(rootPath)

    Dim folderName = System.IO.Path.Combine(rootPath, Me.Database.Name & ".html")

    Using stream = New System.IO.StreamWriter(folderName, False, System.Text.Encoding.UTF8)
      stream.Write(Me.GetDocumentation(multithreaded, rootPath))
    End Using

    ' When launch is requested, the written HTML file is handed to Process.Start to open it.
    If launch Then Process.Start(folderName)
  End Sub

  ''' <summary>
  ''' Allows generation only when the USERDNSDOMAIN environment variable equals a fixed domain,
  ''' compared case-insensitively. An unset variable returns Nothing, which never compares equal, so
  ''' the result is False.
  ''' </summary>
  Private Shared Function MayGenerateDocumentation() As Boolean
    Return String.Compare(Environment.GetEnvironmentVariable("USERDNSDOMAIN"), "CORP.EXAMPLE", True) = 0
  End Function

  Public Sub SaveDocumentation(multithreaded As Boolean, subfolderName As String)
    Me.GenerateDocumentation(multithreaded, False, subfolderName)
  End Sub

  Public Sub SaveAndLaunchDocumentation(multithreaded As Boolean, subfolderName As String)
    Me.GenerateDocumentation(multithreaded, True, subfolderName)
  End Sub

  ''' <summary>
  ''' Uses the same root folder and permission check as GenerateDocumentation. The file is named
  ''' after the application name with a fixed suffix rather than after the database, and
  ''' UserManualCreator does the actual writing.
  ''' </summary>
  Public Sub SaveHtmlUserManual(subfolderName As String)
    Dim rootPath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Fabrikam Application Creator Documentation")
    If Not String.IsNullOrEmpty(subfolderName) Then rootPath = System.IO.Path.Combine(rootPath, subfolderName)

    If Not ApplicationDescription.MayGenerateDocumentation Then Return
    If Not System.IO.Directory.Exists(rootPath) Then System.IO.Directory.CreateDirectory(rootPath)

    Dim fileName = System.IO.Path.Combine(rootPath, Me.Name & " Benutzerhandbuch.html")

    Dim userManualCreator = New UserManualCreator
    userManualCreator.CreateManual(Me, fileName)
  End Sub

  ''' <summary>
  ''' Emits two member-level SuppressMessage attributes for the naming rules CA1704 and CA1709 into
  ''' generated source. The eight-space indentation matches members written inside a class.
  ''' </summary>
  Friend Shared Sub DataGateWriteFxCopMemberAttributes(writer As TextWriter)
    With writer
      .WriteLine("    <System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1704:IdentifiersShouldBeSpelledCorrectly"")>")
      .WriteLine("    <System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1709:IdentifiersShouldBeCasedCorrectly"")>")
    End With
  End Sub

  ''' <summary>
  ''' Writes one assembly-level CA1704 suppression for each part that SplitNameParts returns, with
  ''' that part as the MessageId. For example, namespace "My.Model" and identifier "OrderLine" give
  ''' the Target "My.Model.DataGate.OrderLine".
  ''' </summary>
  Friend Shared Sub DataGateWriteFxCopNameAssemblyAttributes(writer As TextWriter, describerNamespace As String, identifierName As String)
    For Each namePart In NamedObject.SplitNameParts(identifierName)
      writer.WriteLine("<Assembly: System.Diagnostics.CodeAnalysis.SuppressMessage(""Microsoft.Naming"", ""CA1704:IdentifiersShouldBeSpelledCorrectly"", MessageId:=""{0}"", Scope:=""type"", Target:=""{1}.DataGate.{2}"")>", namePart, describerNamespace, identifierName)
    Next
  End Sub

  ''' <summary>
  ''' Generates a typed FindBy{indexTitle}Index function that forwards its arguments to
  ''' FindBy{indexTitle}IndexUntyped. For title "Code" and one non-nullable field "CustomerId" of
  ''' type T, the output is "Public Function FindByCodeIndex([customerId] As T) As [OrderRow]", with
  ''' the same parameters passed on in the Return line.
  ''' </summary>
  Private Shared Sub WriteFindByUniqueIndex(describerNamespace As String, writer As StringWriter, indexTitle As String, index As Index)
    With writer
      .WriteLine()
      ApplicationDescription.DataGateWriteFxCopMemberAttributes(writer)
      .Write("        Public Function FindBy{0}Index(", indexTitle)
      ' Despite its name, this flag is False only before the first field, so a comma separator is
      ' written before every field except the first.
      Dim isFirst = False
      For Each indexField In index.Fields
        If isFirst Then
          .Write(", ")
        Else
          isFirst = True
        End If
        .Write("["c)
        ' Lower-cases only the first character and wraps the name in brackets so that names which
        ' collide with VB keywords still compile. A field with an empty name would fail at
        ' Chars(0).
        .Write(Char.ToLowerInvariant(indexField.Field.Name.Chars(0)))
        .Write(indexField.Field.Name.Substring(1))
        .Write("] As ")
        .Write(indexField.Field.DataGatePropertyTypeFullName(describerNamespace))
        ' "?" makes the parameter nullable only when the field is nullable and also carries this
        ' DataGate style. Otherwise the plain property type is used.
        If indexField.Field.IsNullable AndAlso indexField.Field.DataGateHasStyle(Field.DataGateFieldStyles.UseNullableTypeInSetterTypeParameter) Then .Write("?")
      Next
      .WriteLine(") As [{0}Row]", index.Parent.Name)
      .Write("            Return FindBy{0}IndexUntyped(", indexTitle)
      ' The flag must be reset here, otherwise the forwarding call would start with a stray comma.
      isFirst = False
      For Each indexField In index.Fields
        If isFirst Then
          .Write(", ")
        Else
          isFirst = True
        End If
        .Write("["c)
        .Write(Char.ToLowerInvariant(indexField.Field.Name.Chars(0)))
        .Write(indexField.Field.Name.Substring(1))
        .Write("]"c)
      Next
      .WriteLine(")")
      .WriteLine("        End Function")
    End With
  End Sub

End Class
