' Writes the global field and business-rule reference sections of the HTML documentation for the
' application's database into an HtmlDocumenter supplied by the caller. DocumentFieldOverviews
' runs a fixed sequence of sections: fields by name and by type, supplement field views, four
' supplement-field listings that each group by a different naming function, and a flat table of
' dynamic field supplements. The grouped sections share one pattern: a bookmark and heading, a
' linked list of groups, then for each group a heading, a first-letter link list and a table whose
' links point into per-table pages named after the table. DocumentFieldBasedBusinessRulesByType
' follows the same pattern for business rules. Each method closes every heading level it opens.
Imports MiraRex.ApplicationCreator.ApplicationDescription
Imports MiraRex.Utilities

Partial Public Class ApplicationDescription
    Implements ICheckable

    ''' <summary>
    ''' Collects every result field of every supplement field view in every table and groups the
    ''' rows by the name nameGetter returns. Rows are sorted by that name, then field, table and
    ''' select view name, so rows inside each group stay in that order. For example, two tables
    ''' whose views both return a field Amount, documented by Name, give a heading count of 2 and
    ''' one group "Amount (2)".
    ''' </summary>
    Private Sub DocumentSupplementFields(ByVal doc As HtmlDocumenter, ByVal bookmark As String, ByVal heading As String, ByVal nameGetter As DocumentationNameGetter)

        doc.Bookmark(bookmark)

        ' Get the list of all nameGetters
        Dim Infos = (From Table In Me.Database.Tables
                    From View In Table.SupplementFieldViews
                    From ResultField In View.ResultFields
                    Select Table, View, ResultField,
                    DocumentationName = nameGetter(ResultField)
                    Order By DocumentationName, ResultField.Name, Table.Name, View.SelectView.Name).ToList
        ' The early return comes before IncreaseHeadingLevel, so heading levels stay balanced when
        ' there is nothing to list, and the heading then carries no count.
        If Infos.Count = 0 Then
            doc.Heading(heading)
            doc.Paragraph("(None)")
            Return
        End If
        doc.Heading(String.Format("{0} ({1:N0})", heading, Infos.Count))

        ' Group them by documentation name and select required properties
        Dim Groups = (From info In Infos
            Group By info.DocumentationName Into Group
            Select New With {.DocumentationName = DocumentationName, .GroupInfos = Group}).ToList

        ' Document the list of nameGetters overview

        doc.ListBegin()
        ' put the fields names into the overview.
        For Each Group In Groups
            ' A group's anchor is the section bookmark plus "_" plus the documentation name; the
            ' same string is rebuilt below for the group bookmark and its first-letter list, so
            ' all three must be built the same way for the links to resolve.
            doc.BookmarkLinkListEntry(bookmark & "_" & Group.DocumentationName, String.Format("{0} ({1:N0})",
                                                                                              Group.DocumentationName,
                                                                                              Group.GroupInfos.Count))
        Next
        doc.ListEnd()

        ' Document each Group seperately
        doc.IncreaseHeadingLevel()
        For Each Group In Groups
            doc.Bookmark(bookmark & "_" & Group.DocumentationName)
            doc.Heading(String.Format("{0} ({1:N0})",
                                      Group.DocumentationName,
                                      Group.GroupInfos.Count))
            ' The first-letter list is built from the field names in this group;
            ' FirstLetterBookmark in each row and FirstLetterLinksFinished after the table belong
            ' to the same list.
            doc.FirstLetterLinkList(bookmark & "_" & Group.DocumentationName,
                                    From info In Group.GroupInfos Select info.ResultField.Name)

            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("ResultField")
            doc.TableCell("Table")
            doc.TableCell("IsNullable")
            doc.TableCell("Supplement")
            doc.TableRowEnd()

            ' document each info
            For Each info In Group.GroupInfos

                doc.TableRowBegin()

                doc.TableCellBegin()
                doc.FirstLetterBookmark(doc.GetNamedObjectText(info.ResultField, False, False))
                ' Points to the anchor on the table's page; for table Order, view Customer and
                ' field Name the anchor is "Table_Order_SupplementFieldView_Customer_Field_Name"
                ' on the page Order.html under the content folder prefix.
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                         doc.GetNamedObjectText(info.ResultField, False, False),
                                         "Table_" & info.Table.Name & "_SupplementFieldView_" & info.View.SelectView.Name & "_Field_" &
                                         info.ResultField.Name)
                doc.TableCellEnd()

                doc.TableCellBegin()
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                         doc.GetNamedObjectText(info.Table, False, False), Nothing)
                doc.TableCellEnd()

                doc.TableCell(info.ResultField.IsNullable.ToString)

                doc.TableCellBegin()
                ' Same page and anchor scheme as the field link, but without the "_Field_" part,
                ' so it targets the view itself.
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                         doc.GetNamedObjectText(info.View.SelectView, False, False),
                                         "Table_" & info.Table.Name & "_SupplementFieldView_" & info.View.SelectView.Name)
                doc.TableCellEnd()

                doc.TableRowEnd()

            Next

            doc.TableEnd()
            doc.FirstLetterLinksFinished()

        Next
        doc.DecreaseHeadingLevel()

    End Sub

    ''' <summary>
    ''' Opens two heading levels, one for the "Global Fields References" heading and one for its
    ''' subsections, and closes both at the end. Within each pair of ByName or ByType calls, only
    ''' the bookmark, the heading and the final Boolean differ.
    ''' </summary>
    Private Sub DocumentFieldOverviews(ByVal doc As HtmlDocumenter)

        doc.IncreaseHeadingLevel()

        doc.Heading("Global Fields References")
        doc.IncreaseHeadingLevel()

        DocumentFieldOverviewsByName(doc, "FieldsByName", "Fields by Name", False)

        DocumentFieldOverviewsByName(doc, "FieldsByFriendlyName", "Fields by FriendlyName", True)

        DocumentFieldOverviewsByType(doc, "FieldsByType", "Fields by Type", False)

        DocumentFieldOverviewsByType(doc, "FieldsBySqlServerType", "Fields by SQL Server Type", True)

        DocumentSupplementFieldViews(doc)

        DocumentSupplementFields(doc, "SupplementFieldsByName", "Supplement Fields by Name",
                                           Function(ByVal field As Field) field.Name)

        DocumentSupplementFields(doc, "SupplementFieldsByFriendlyName", "Supplement Fields by Friendly Name",
                                           Function(ByVal field As Field) field.FriendlyName)

        ' Groups by the runtime type of each field object, so each distinct field class gets its
        ' own group.
        DocumentSupplementFields(doc, "SupplementFieldsByType", "Supplement Fields by Type",
                                           Function(ByVal field As Field) field.GetType.FullName)

        DocumentSupplementFields(doc, "SupplementFieldsBySqlServerType", "Supplement Fields by SQL Server Type",
                                           Function(ByVal field As Field) field.SqlServerMainTypeName)

        doc.Bookmark("DynamicFieldSupplementsByType")

        ' Dynamic supplements are listed in one flat table sorted by table and then supplement
        ' name. Unlike the grouped sections, the heading shows the count even when it is zero.
        Dim Infos = (From Table In Me.Database.Tables
                    From Supplement In Table.DynamicFieldSupplements
                    Select Table, Supplement
                    Order By Table.Name, Supplement.Name).ToList

        doc.Heading(String.Format("Dynamic Field Supplements by Type ({0:N0})", Infos.Count))

        If Infos.Count = 0 Then
            doc.Paragraph("(None)")
        Else
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Table")
            doc.TableCell("Name")
            doc.TableCell("Type")
            doc.TableCell("Description")
            doc.TableRowEnd()

            ' document each info
            For Each info In Infos

                doc.TableRowBegin()

                doc.TableCellBegin()
                doc.BookmarkExternalLinkListEntry(doc.ContentFolderPrefix & info.Table.Name & ".html",
                                         doc.GetNamedObjectText(info.Table, False, False), Nothing)
                doc.TableCellEnd()

                doc.TableCell(doc.GetNamedObjectText(info.Supplement, False, False))
                doc.TableCell(info.Supplement.GetType.FullName)
                doc.TableCell(info.Supplement.Description)

                doc.TableRowEnd()
            Next
            doc.TableEnd()
        End If

        ' Closes the subsection level and then the level opened at the start of the method.
        doc.DecreaseHeadingLevel()

        doc.DecreaseHeadingLevel()

    End Sub

    ''' <summary>
    ''' Maps a missing field to an empty string so that rules without a watched field can still be
    ''' sorted by name; the empty string sorts before any non-empty name.
    ''' </summary>
    Private Shared Function GetNullableFieldName(ByVal field As Field) As String
        If field Is Nothing Then Return String.Empty
        Return field.Name
    End Function

    ''' <summary>
    ''' Groups every field-based business rule of every table by the full name of the rule's runtime
    ''' type. The Count from Group By is the number of rules of that type across all tables, and
    ''' groups are written in name order.
    ''' </summary>
    Private Sub DocumentFieldBasedBusinessRulesByType(ByVal doc As HtmlDocumenter)

        doc.IncreaseHeadingLevel()

        doc.Bookmark("FieldBasedBusinessRulesByType")
        doc.Heading("FieldBasedBusinessRules by Type")

        ' Get the list of all Rules
        Dim Grouped = (From t In Me.Database.Tables
                   From r In t.FieldBasedBusinessRules
                   Select GroupName = r.GetType.FullName, Table = t, WatchedField = r.WatchedField,
                   WatchedFieldName = GetNullableFieldName(r.WatchedField)
                   Group By GroupName Into Group, Count
                   Order By GroupName).ToList

        ' Document the list of Rules

        doc.ListBegin()
        ' put the rule names into the overview.
        For Each Value In Grouped
            doc.BookmarkLinkListEntry("FieldBasedBusinessRuleType_" & Value.GroupName,
                                      String.Format("{0} ({1:N0})", Value.GroupName, Value.Count))
        Next
        doc.ListEnd()

        ' Document each rule seperately
        doc.IncreaseHeadingLevel()
        For Each Value In Grouped

            ' The same bookmark text serves as the group anchor, as the target of the overview
            ' list entry and as the key of the first-letter list.
            Dim BookmarkText = "FieldBasedBusinessRuleType_" & Value.GroupName

            doc.Bookmark(BookmarkText)
            doc.Heading(String.Format("{0} ({1:N0})", Value.GroupName, Value.Count))
            ' The first-letter list is built from table names, matching the FirstLetterBookmark
            ' written with the table name in each row.
            doc.FirstLetterLinkList(BookmarkText, From r In Value.Group Select r.Table.Name)

            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Table")
            doc.TableCell("WatchedField")
            doc.TableRowEnd()

            ' Rows are sorted again by table and then by watched field name, so within one table
            ' the rules that have no watched field come first.
            For Each r In (From g In Value.Group Order By g.Table.Name, g.WatchedFieldName)

                doc.TableRowBegin()

                doc.TableCellBegin()
                doc.FirstLetterBookmark(r.Table.Name)
                doc.BookmarkExternalLink(doc.ContentFolderPrefix & r.Table.Name & ".html",
                                         doc.GetNamedObjectText(r.Table, False, False), Nothing)
                doc.TableCellEnd()

                doc.TableCellBegin()
                ' A rule without a watched field gets an empty cell instead of a link.
                If r.WatchedField IsNot Nothing Then
                    doc.BookmarkExternalLink(doc.ContentFolderPrefix & r.Table.Name & ".html",
                                             doc.GetNamedObjectText(r.WatchedField, False, False),
                                             "Table_" & r.Table.Name & "_Field_" & r.WatchedField.Name)
                End If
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
    ''' Lets the validator append its SQL Server check condition to a new ConditionBuilder and
    ''' returns the builder's text.
    ''' </summary>
    Private Shared Function GetCheckExpression(ByVal validator As RowValidatorBase) As String
        Dim b = New ConditionBuilder()
        validator.AddSqlServerCheckExpression(b)
        Return b.ToString()
    End Function


End Class
