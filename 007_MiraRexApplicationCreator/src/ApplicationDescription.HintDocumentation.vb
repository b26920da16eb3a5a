#Region "Imports"
Imports SF.Utils
Imports SF.Utils.ObjectFramework
#End Region

Partial Public Class ApplicationDescription
    Implements ICheckable

#Region "HTML Documenter Pages"

#Region "Hints By Type"
    ''' <summary>
    ''' Collects every table, field, supplement field, procedure, procedure parameter and parameter
    ''' template that carries hints into one list, then groups the hints by runtime type name and
    ''' writes, for each type, a contents entry and two tables sorted in different orders. Unlike
    ''' the other by-type sections, the opening bookmark and heading are written at the caller's
    ''' current level, and the level is raised only later for the per-type headings.
    ''' </summary>
    Private Sub DocumentHintsByType(ByVal doc As HtmlDocumenter)
        doc.Bookmark("HintsByType")
        doc.Heading("Hints by Type")
        ' Every branch must build the same anonymous shape (same names, types and order) or
        ' Union will not compile, so the casts to NamedObject and the typed Nothing are
        ' needed.
        Dim HintObjectList = _
            (
                From t As Table In Database.Tables _
                Where _
                    t.Hints.Count > 0 _
                Select _
                    New With _
                        { _
                        .HintableNamedObject = CType(t, NamedObject), _
                        .ObjectType = "Table", _
                        .ObjectFile = String.Empty, _
                        .ObjectLink = "Table_" & t.Name, _
                        .ParentType = String.Empty, _
                        .Parent = CType(Nothing, NamedObject), _
                        .ParentLink = String.Empty _
                        } _
            ).Union _
                (
                    From t As Table In Database.Tables _
                    From f As Field In t.Fields _
                    Where _
                        f.Hints.Count > 0 _
                    Select _
                        New With _
                        { _
                        .HintableNamedObject = CType(f, NamedObject), _
                        .ObjectType = "Field", _
                        .ObjectFile = String.Empty, _
                        .ObjectLink = "Table_" & t.Name & "_Field_" & f.Name, _
                        .ParentType = "Table", _
                        .Parent = CType(t, NamedObject), _
                        .ParentLink = "Table_" & t.Name _
                        } _
                ).Union _
                (
                    From t As Table In Database.Tables _
                    From s As SupplementFieldView In t.SupplementFieldViews _
                    From f As Field In s.ResultFields _
                    Where _
                        f.Hints.Count > 0 _
                    Select _
                        New With _
                        { _
                        .HintableNamedObject = CType(f, NamedObject), _
                        .ObjectType = "Supplement Field", _
                        .ObjectFile = String.Empty, _
                        .ObjectLink = "Table_" & t.Name & "_SupplementFieldView_" & s.SelectView.Name & "_Field_" & f.Name, _
                        .ParentType = "Supplement View", _
                        .Parent = CType(s.SelectView, NamedObject), _
                        .ParentLink = "Table_" & t.Name & "_SupplementFieldView_" & s.SelectView.Name _
                        } _
                ) _
                .Union _
                    (
                        From p As Procedure In Database.Procedures _
                        Where _
                            p.Hints.Count > 0 _
                        Select _
                            New With _
                            { _
                            .HintableNamedObject = CType(p, NamedObject), _
                            .ObjectType = "Procedure", _
                            .ObjectFile = String.Empty, _
                            .ObjectLink = "Procedure_" & p.Name, _
                            .ParentType = String.Empty, _
                            .Parent = CType(Nothing, NamedObject), _
                            .ParentLink = String.Empty _
                            } _
                    ) _
                .Union _
                    (
                        From p As Procedure In Database.Procedures _
                        Where _
                            p.Parameters IsNot Nothing _
                        From para As ProcedureParameter In p.Parameters _
                        Where _
                            para.Hints.Count > 0 _
                        Select _
                            New With _
                            { _
                            .HintableNamedObject = CType(para, NamedObject), _
                            .ObjectType = "ProcedureParameter", _
                            .ObjectFile = String.Empty, _
                            .ObjectLink = "Procedure_" & p.Name & "_Parameter_" & para.Name, _
                            .ParentType = "Procedure", _
                            .Parent = CType(p, NamedObject), _
                            .ParentLink = "Procedure_" & p.Name _
                            } _
                    ) _
                .Union _
                    (
                        From p As Procedure In Database.Procedures _
                        Where _
                            p.Parameters IsNot Nothing _
                        From para As ProcedureParameter In p.Parameters _
                        Where _
                            para.Template.Hints.Count > 0 _
                        Select _
                            New With _
                            { _
                            .HintableNamedObject = CType(para.Template, NamedObject), _
                            .ObjectType = "ProcedureParameterTemplateField", _
                            .ObjectFile = String.Empty, _
                            .ObjectLink = "Procedure_" & p.Name & "_Parameter_" & para.Name, _
                            .ParentType = "Procedure", _
                            .Parent = CType(p, NamedObject), _
                            .ParentLink = "Procedure_" & p.Name _
                            } _
                    ) _
                .ToList
        ' One row per hint, so an object with two hints of the same type is listed twice, and
        ' the counts shown are hint counts, not object counts.
        Dim HintObjectsByType = From HintObject In HintObjectList _
            From Hint In CType(HintObject.HintableNamedObject, IHintable).Hints _
            Group By TypeName = Hint.GetType.FullName Into HintObjects = Group _
            Order By TypeName
        ' The contents list shows each type with its count; N0 adds group separators, for
        ' example 1234 becomes "1,234" in an English culture.
        doc.ListBegin()
        ' HintObjectsByType is a deferred query, so this loop and the one below each run the
        ' selection and grouping again over HintObjectList. Each group element pairs the
        ' HintObject record with one Hint, which is why later code reads HintObject.HintObject.
        For Each HintObjectByType In HintObjectsByType
            ' The bookmark is the prefix plus the hint's full type name, so a hint of type
            ' Ns.SampleHint gives the anchor HintsByType_Ns.SampleHint, and with three such hints
            ' the entry text reads "Ns.SampleHint (3)".
            doc.BookmarkLinkListEntry("HintsByType_" & HintObjectByType.TypeName, _
                String.Format("{0} ({1:N0})", HintObjectByType.TypeName, HintObjectByType.HintObjects.Count))
        Next
        doc.ListEnd()
        ' Raised once here so each type's heading sits one level below the "Hints by Type"
        ' heading.
        doc.IncreaseHeadingLevel()
        For Each HintObjectByType In HintObjectsByType
            ' This bookmark name must match the link built in the contents list above, or that
            ' link goes nowhere.
            doc.Bookmark("HintsByType_" & HintObjectByType.TypeName)
            ' The heading repeats the text of its contents entry, and the bookmark placed just
            ' before it is where that entry's link lands.
            doc.Heading(String.Format("{0} ({1:N0})", HintObjectByType.TypeName, HintObjectByType.HintObjects.Count))
            ' A short list under each type heading links to its two tables, one sorted by object
            ' and one by parent.
            doc.ListBegin()
            ' These two anchor suffixes must match the bookmarks placed before each table
            ' below.
            doc.BookmarkLinkListEntry("HintsByType_" & HintObjectByType.TypeName & "_ByObjectNameObjectTypeParentType", "By Object Name, Object Type, Parent Type")
            doc.BookmarkLinkListEntry("HintsByType_" & HintObjectByType.TypeName & "_ByParentTypeParentNameObjectName", "By Parent Type, Parent Name, Object Name")
            doc.ListEnd()
            ' Raised again so both table headings nest under the type heading. The decrease at the
            ' end of each pass undoes it, so every type starts at the same level.
            doc.IncreaseHeadingLevel()
            doc.Bookmark("HintsByType_" & HintObjectByType.TypeName & "_ByObjectNameObjectTypeParentType")
            doc.Heading("By Object Name, Object Type, Parent Type")
            ' The letter links and the per-row letter bookmarks both use
            ' HintableNamedObject.Name, so every letter offered has a row to land on.
            doc.FirstLetterLinkList("HintsByType_" & HintObjectByType.TypeName, _
                From hintObject In HintObjectByType.HintObjects Select hintObject.HintObject.HintableNamedObject.Name)
            ' First table: one row per hint, so the same object appears once for each hint of this
            ' type it carries.
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Object")
            doc.TableCell("Object Type")
            doc.TableCell("Parent Type")
            doc.TableCell("Parent")
            doc.TableRowEnd()
            ' Rows are sorted by name so that rows starting with the same letter sit together
            ' under the letter bookmarks.
            For Each HintObject In _
                From ho In HintObjectByType.HintObjects _
                Order By ho.HintObject.HintableNamedObject.Name, ho.HintObject.ObjectType, ho.HintObject.ParentType
                doc.TableRowBegin()
                doc.TableCellBegin()
                ' The letter bookmark goes into the first cell ahead of the object link, so a
                ' first-letter link jumps to the row itself.
                doc.FirstLetterBookmark(HintObject.HintObject.HintableNamedObject.Name)
                ' Every branch that builds HintObjectList sets ObjectFile to String.Empty, so for
                ' the list built above the Else branch runs and the link is an in-page bookmark.
                ' The external form is taken only for a record with a non-empty file name.
                If HintObject.HintObject.ObjectFile.Length > 0 Then
                    doc.BookmarkExternalLink(HintObject.HintObject.ObjectFile, doc.GetNamedObjectText(HintObject.HintObject.HintableNamedObject, False, False), _
                        HintObject.HintObject.ObjectLink)
                Else
                    ' ObjectLink was built per kind: a field Id in table Orders gives
                    ' Table_Orders_Field_Id. A parameter template gets its parameter's anchor,
                    ' such as Procedure_Save_Parameter_Key, because both procedure-parameter
                    ' branches build the same string.
                    doc.BookmarkLink(HintObject.HintObject.ObjectLink, doc.GetNamedObjectText(HintObject.HintObject.HintableNamedObject, False, False))
                End If
                doc.TableCellEnd()
                ' ObjectType holds the fixed label set by the branch that built the record, such
                ' as Field or Supplement Field, not a runtime type name.
                doc.TableCell(HintObject.HintObject.ObjectType)
                doc.TableCell(HintObject.HintObject.ParentType)
                doc.TableCellBegin()
                ' Tables and procedures have no parent, so their Parent cell stays empty.
                If Not HintObject.HintObject.Parent Is Nothing Then
                ' The parent link uses the same ObjectFile test as the object link, so both links
                ' in a row are either external or in-page.
                If HintObject.HintObject.ObjectFile.Length > 0 Then
                    doc.BookmarkExternalLink(HintObject.HintObject.ObjectFile, doc.GetNamedObjectText(HintObject.HintObject.Parent, False, False), _
                        HintObject.HintObject.ParentLink)
                Else
                    ' ParentLink names the parent's own anchor. For a supplement field the parent
                    ' is the supplement's SelectView, giving for example
                    ' Table_Orders_SupplementFieldView_Lookup.
                    doc.BookmarkLink(HintObject.HintObject.ParentLink, doc.GetNamedObjectText(HintObject.HintObject.Parent, False, False))
                End If
                End If
                doc.TableCellEnd()
                doc.TableRowEnd()
            Next
            ' The letter bookmarks are closed before the table ends.
            doc.FirstLetterLinksFinished()
            doc.TableEnd()
            ' The second table has no first-letter links because its rows are ordered by parent
            ' type and parent name, so rows with the same object initial do not sit together.
            doc.Bookmark("HintsByType_" & HintObjectByType.TypeName & "_ByParentTypeParentNameObjectName")
            doc.Heading("By Parent Type, Parent Name, Object Name")
            doc.TableBegin()
            doc.TableRowBegin()
            doc.TableCell("Parent Type")
            doc.TableCell("Parent")
            doc.TableCell("Object Type")
            doc.TableCell("Object")
            doc.TableRowEnd()
            ' Entries without a parent have an empty ParentType and sort first. A missing
            ' parent sorts under an empty name, which avoids reading Name from Nothing.
            For Each HintObject In _
                From ho In HintObjectByType.HintObjects _
                Order By ho.HintObject.ParentType, _
                    If(ho.HintObject.Parent Is Nothing, String.Empty, ho.HintObject.Parent.Name), _
                    ho.HintObject.HintableNamedObject.Name
                doc.TableRowBegin()
                ' Columns here run parent first, the reverse of the first table, so they follow
                ' this table's sort order.
                doc.TableCell(HintObject.HintObject.ParentType)
                doc.TableCellBegin()
                ' Tables and procedures have no parent, so their Parent cell stays empty.
                If Not HintObject.HintObject.Parent Is Nothing Then
                ' This parent-link logic matches the first table's, so a change to how links are
                ' chosen has to be made in both places.
                If HintObject.HintObject.ObjectFile.Length > 0 Then
                    doc.BookmarkExternalLink(HintObject.HintObject.ObjectFile, doc.GetNamedObjectText(HintObject.HintObject.Parent, False, False), _
                        HintObject.HintObject.ParentLink)
                Else
                    doc.BookmarkLink(HintObject.HintObject.ParentLink, doc.GetNamedObjectText(HintObject.HintObject.Parent, False, False))
                End If
                End If
                doc.TableCellEnd()
                ' Object Type comes before the object here, keeping the parent-first column order.
                doc.TableCell(HintObject.HintObject.ObjectType)
                doc.TableCellBegin()
                ' The object link comes last in this table but uses the same ObjectFile test and
                ' ObjectLink as the first table, so both tables point to the same anchors.
                If HintObject.HintObject.ObjectFile.Length > 0 Then
                    doc.BookmarkExternalLink(HintObject.HintObject.ObjectFile, doc.GetNamedObjectText(HintObject.HintObject.HintableNamedObject, False, False), _
                        HintObject.HintObject.ObjectLink)
                Else
                    doc.BookmarkLink(HintObject.HintObject.ObjectLink, doc.GetNamedObjectText(HintObject.HintObject.HintableNamedObject, False, False))
                End If
                doc.TableCellEnd()
                doc.TableRowEnd()
            Next
            doc.TableEnd()
            ' Closes the level raised before the two table headings. Without it, each later type's
            ' heading would sink one level deeper.
            doc.DecreaseHeadingLevel()
        Next
        ' This closes the level opened before the per-type loop; the level opened inside the
        ' loop is closed at the end of each pass.
        doc.DecreaseHeadingLevel()
    End Sub
#End Region

#End Region

End Class
