' Writes the parts of the HTML documentation that list row validators, row-based business rules
' and runtime calculators grouped by concrete runtime type, and also renders a find-view
' supplement as a SQL Server expression. Each documenting method flattens every table's items into
' rows of type name, table and extra data, then groups them by the type's full name. It writes a
' bulleted index of the types with counts, then one bookmarked section per type. Index entries and
' sections are joined by bookmark names built from a fixed prefix plus the type's full name, so
' both places must use the same prefix. Each method raises the heading level twice and lowers it
' twice, ending at the level it started.
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes
Imports MiraRex.ApplicationCreator.SqlServer


Partial Public Class ApplicationDescription

    ''' <summary>
    ''' Besides the type, each flattened row carries the validator's action and its persisted CHECK
    ''' text from GetCheckExpression, which the per-type table sorts on and shows.
    ''' </summary>
    Private Sub DocumentRowValidatorsByType(ByVal doc As HtmlDocumenter)
        doc.IncreaseHeadingLevel()
        doc.Bookmark("RowValidatorsByType")
        doc.Heading("RowValidators by Type")
        ' The query is deferred, so each of the two For Each loops below runs the grouping, and
        ' the GetCheckExpression calls, again.
        Dim RowValidators = From t In Database.Tables From r In t.RowValidators
                            Select GroupName = r.GetType.FullName, Table = t, r.Action, CheckExpression = GetCheckExpression(r)
                            Group By GroupName Into Group, Count()
                            Order By GroupName
        doc.ListBegin()
        For Each RowValidator In RowValidators
            ' N0 formats the count with group separators and no decimals, so 1234 validators of
            ' one type read as "TypeName (1,234)" under an English culture.
            doc.BookmarkLinkListEntry("RowValidatorType_" & RowValidator.GroupName, String.Format("{0} ({1:N0})", RowValidator.GroupName, RowValidator.Count))
        Next
        doc.ListEnd()
        ' The second raise puts the per-type headings one level below the "RowValidators by Type"
        ' heading.
        doc.IncreaseHeadingLevel()
        For Each RowValidator In RowValidators
            Dim BookMark = "RowValidatorType_" & RowValidator.GroupName
            doc.Bookmark(BookMark)
            doc.Heading(String.Format("{0} ({1:N0})", RowValidator.GroupName, RowValidator.Count))
            ' The first-letter link list is written from the group's table names before any row;
            ' each row then calls FirstLetterBookmark, and FirstLetterLinksFinished follows the
            ' table.
            doc.FirstLetterLinkList(BookMark, From r In RowValidator.Group Select r.Table.Name)
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Table")
            doc.TableCell("Action")
            doc.TableCell("Persisted CHECK Expression")
            doc.TableRowEnd()
            ' Rows sort by table name, then action, then check text, so a table with several
            ' validators of this type gets one row for each in a fixed order.
            For Each RowValidatorRow In (From r In RowValidator.Group Order By r.Table.Name, r.Action, r.CheckExpression)
                doc.TableRowBegin()
                doc.TableCellBegin()
                doc.FirstLetterBookmark(RowValidatorRow.Table.Name)
                ' Links to the table's own page, named from the table name plus .html under the
                ' documenter's content folder prefix.
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & RowValidatorRow.Table.Name & ".html", doc.GetNamedObjectText(RowValidatorRow.Table, False, False), Nothing)
                doc.TableCellEnd()
                doc.TableCell(RowValidatorRow.Action.ToString)
                doc.TableCell(RowValidatorRow.CheckExpression)
                doc.TableRowEnd()
            Next
            doc.TableEnd()
            doc.FirstLetterLinksFinished()
        Next
        doc.DecreaseHeadingLevel()
        ' Matches the two raises at the start of the method.
        doc.DecreaseHeadingLevel()
    End Sub

    Private Sub DocumentRowBasedBusinessRulesByType(ByVal doc As HtmlDocumenter)
        doc.IncreaseHeadingLevel()
        doc.Bookmark("RowBasedBusinessRulesByType")
        doc.Heading("RowBasedBusinessRules by Type")
        Dim Rules = From t In Database.Tables From r In t.RowBasedBusinessRules
                    Select GroupName = r.GetType.FullName, Table = t
                    Group By GroupName Into Group, Count()
                    Order By GroupName
        doc.ListBegin()
        For Each Rule In Rules
            doc.BookmarkLinkListEntry("RowBasedBusinessRuleType_" & Rule.GroupName, String.Format("{0} ({1:N0})", Rule.GroupName, Rule.Count))
        Next
        doc.ListEnd()
        doc.IncreaseHeadingLevel()
        For Each Rule In Rules
            Dim BookMark = "RowBasedBusinessRuleType_" & Rule.GroupName
            doc.Bookmark(BookMark)
            doc.Heading(String.Format("{0} ({1:N0})", Rule.GroupName, Rule.Count))
            doc.FirstLetterLinkList(BookMark, From r In Rule.Group Select r.Table.Name)
            doc.ListBegin()
            ' Regrouping by table name merges several rules of this type on one table into a
            ' single list entry, which takes its table from the group's first row because every
            ' row in the group has that table name.
            For Each GroupByClass In (From r In Rule.Group
                                      Group By Name = r.Table.Name Into Group, Count())
                doc.ListEntryBegin()
                doc.FirstLetterBookmark(GroupByClass.Group.First.Table.Name)
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & GroupByClass.Group.First.Table.Name & ".html", doc.GetNamedObjectText(GroupByClass.Group.First.Table, False, False), Nothing)
                ' The count suffix is added only for repeats: a table with three rules of this
                ' type shows " (3)", while a table with one shows none.
                If GroupByClass.Count > 1 Then doc.Text(String.Format(" ({0:N0})", GroupByClass.Count))
                doc.ListEntryEnd()
            Next
            doc.ListEnd()
            doc.FirstLetterLinksFinished()
        Next
        doc.DecreaseHeadingLevel()
        doc.DecreaseHeadingLevel()
    End Sub

    Private Sub DocumentRuntimeCalculatorsByType(ByVal doc As HtmlDocumenter)
        doc.IncreaseHeadingLevel()
        doc.Bookmark("RuntimeCalculatorsByType")
        doc.Heading("RuntimeCalculators by Type")
        Dim RuntimeCalculators = From t In Database.Tables From c In t.RuntimeCalculators
                                 Select GroupName = c.GetType.FullName, Table = t, Calculator = c
                                 Group By GroupName Into Group, Count()
                                 Order By GroupName
        doc.ListBegin()
        For Each RuntimeCalculator In RuntimeCalculators
            doc.BookmarkLinkListEntry("RuntimeCalculatorType_" & RuntimeCalculator.GroupName, String.Format("{0} ({1:N0})", RuntimeCalculator.GroupName, RuntimeCalculator.Count))
        Next
        doc.ListEnd()
        doc.IncreaseHeadingLevel()
        For Each RuntimeCalculator In RuntimeCalculators
            Dim BookMark = "RuntimeCalculatorType_" & RuntimeCalculator.GroupName
            doc.Bookmark(BookMark)
            doc.Heading(String.Format("{0} ({1:N0})", RuntimeCalculator.GroupName, RuntimeCalculator.Count))
            doc.FirstLetterLinkList(BookMark, From r In RuntimeCalculator.Group Select r.Table.Name)
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Table")
            doc.TableCell("Invocations")
            doc.TableCell("OutputFields")
            doc.TableRowEnd()
            ' Calculators are not merged by table here, so a table holding two calculators of this
            ' type gets two rows, sorted only by table name.
            For Each GroupByClass In (From r In RuntimeCalculator.Group Order By r.Table.Name)
                doc.TableRowBegin()
                doc.TableCellBegin()
                doc.FirstLetterBookmark(GroupByClass.Table.Name)
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & GroupByClass.Table.Name & ".html", doc.GetNamedObjectText(GroupByClass.Table, False, False), Nothing)
                doc.TableCellEnd()
                doc.TableCell(GroupByClass.Calculator.Invocations.ToString)
                doc.TableCellBegin()
                doc.ListBegin()
                ' Each calculator's output fields become a nested list inside the third cell.
                For Each OutputField In GroupByClass.Calculator.OutputFields
                    doc.ListEntry(doc.GetNamedObjectText(OutputField, False, False))
                Next
                doc.ListEnd()
                doc.TableCellEnd()
                doc.TableRowEnd()
            Next
            doc.TableEnd()
            doc.FirstLetterLinksFinished()
        Next
        doc.DecreaseHeadingLevel()
        doc.DecreaseHeadingLevel()
    End Sub

    Private Shared Function GetFindViewSupplementExpression(ByVal supplement As FindViewSupplementBase) As String
        Dim criteria = supplement.CreateCriteria("@EnteredValue")
        If criteria Is Nothing Then Return String.Empty
        Return criteria.GetSqlServerExpression(New SqlServerCriteriaStatementStyle(String.Empty, False))
    End Function

End Class
