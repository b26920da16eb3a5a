' Holds the search templates of a find view and renders them into an HTML document. Document first
' writes a list of links to each template's anchor. It then writes a table with one row per
' template, showing its position, its flags and the SQL Server expression of each of its criteria.
Imports MiraRex.ApplicationCreator.SqlServer

Public Class FindViewSearchTemplateCollection
    Inherits NamedObjectCollection(Of FindView, FindViewSearchTemplate)

    Public Sub New(ByVal checkChanges As Boolean, ByVal parent As FindView)
        MyBase.New(checkChanges, parent)
    End Sub

    ''' <summary>
    ''' Both loops read table.FindView.SearchTemplates, not this collection's own items. doc and
    ''' table must not be Nothing, and table.FindView must be set.
    ''' </summary>
    Friend Sub Document(ByVal doc As HtmlDocumenter, ByVal table As Table)
        If doc Is Nothing Then
            Throw New ArgumentNullException("doc")
        ElseIf table Is Nothing Then
            Throw New ArgumentNullException("table")
        End If

        doc.ListBegin()
        Dim index As Integer
        Dim searchTemplate As FindViewSearchTemplate
        For Each searchTemplate In table.FindView.SearchTemplates
            ' The link file "<table>.html" and the anchor "Table_<table>_SearchTemplate_<name>"
            ' must match the bookmark written at the start of each row, so both strings have to
            ' change together.
            doc.BookmarkExternalLinkListEntry(table.Name & ".html", doc.GetNamedObjectText(searchTemplate, False, True), "Table_" & table.Name & "_SearchTemplate_" & searchTemplate.Name)
        Next searchTemplate
        doc.ListEnd()

        doc.TableBegin()
        'Kopfzeile
        doc.TableRowBegin()
        doc.TableCell("Index")
        doc.TableCell("SearchTemplate")
        doc.TableCell("SearchImmediately")
        doc.TableCell("AllowAddNew")
        doc.TableCell("AllowLoadAll")
        doc.TableCell("Criteria Expressions")
        doc.TableRowEnd()

        ' One style object is shared to render every criterion expression below.
        Dim critStyle As New SqlServerCriteriaStatementStyle(String.Empty, True)

        For Each searchTemplate In table.FindView.SearchTemplates
            'SearchTemplate
            doc.TableRowBegin()
            doc.TableCellBegin()
            doc.Bookmark("Table_" & table.Name & "_SearchTemplate_" & searchTemplate.Name)
            ' index starts at 0 and grows by one per row, so the first template is shown as 0.
            doc.Text(index.ToString)
            doc.TableCellEnd()
            doc.TableCellBegin()
            doc.NamedObject(searchTemplate, False, True)
            doc.TableCellEnd()
            doc.TableCell(searchTemplate.SearchImmediately.ToString)
            doc.TableCell(searchTemplate.AllowAddNew.ToString)
            doc.TableCell(searchTemplate.AllowLoadAll.ToString)

            doc.TableCellBegin()
            doc.ListBegin()
            ' A template with no criteria gets an empty list in its cell.
            For Each searchCriteria As SearchCriteriaBase In searchTemplate.Criteria
                'CriteriaExpression
                doc.ListEntry(searchCriteria.GetSqlServerExpression(critStyle))
            Next searchCriteria
            doc.ListEnd()
            doc.TableCellEnd()

            doc.TableRowEnd()

            index += 1
        Next searchTemplate


        doc.TableEnd()
    End Sub
End Class
