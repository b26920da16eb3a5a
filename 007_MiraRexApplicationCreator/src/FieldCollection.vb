' Holds a table's fields and writes their HTML documentation. Insert and move checks keep user
' fields from being placed at positions that system fields occupy, and system fields can never be
' moved. Document emits an overview, native and supplement field tables, and a details table. The
' details table sets one "Table_<table>_Field_<field>" bookmark per field, which the name,
' friendly-name, .NET-type and SQL-type lists all link to. Heading levels are raised and lowered
' in matched pairs so nested sections render one level deeper.
Option Strict On
Option Explicit On

Imports MiraRex.Utilities.Collections

Public Class FieldCollection
   Inherits NamedObjectCollection(Of Table, Field)
   Implements IDocumentAsProperty

   Public Sub New(ByVal checkChanges As Boolean, ByVal parent As Table)
      MyBase.New(checkChanges, parent)
   End Sub

   ''' <summary>
   ''' The base check runs first. A False result from it is passed through, but landing on a system
   ''' field throws instead. Indexes at or past Count are appends and skip the system-field test.
   ''' For example, with system fields at 0 and 1, inserting at 1 throws and inserting at 2 is
   ''' allowed.
   ''' </summary>
   Protected Overrides Function Validate(ByVal targetIndex As Integer, ByVal item As Field) As Boolean
      If MyBase.Validate(targetIndex, item) Then
         If targetIndex < Me.Count AndAlso Me(targetIndex).IsSystemField Then
            Throw New InvalidOperationException("You cannot insert fields before system fields.")
         End If
         Return True

      Else
         Return False
      End If
   End Function

   ''' <summary>
   ''' Both ends are checked after the base validation. A system field at fromIndex can never move,
   ''' and no field may move to an index currently held by a system field.
   ''' </summary>
   Protected Overrides Sub CheckMoveIndexes(ByVal fromIndex As Integer, ByVal toIndex As Integer)
      MyBase.CheckMoveIndexes(fromIndex, toIndex)
      If Me(fromIndex).IsSystemField Then
         Throw New InvalidOperationException("You cannot move system fields.")
      End If
      If toIndex < Me.Count AndAlso Me(toIndex).IsSystemField Then
         Throw New InvalidOperationException("Yout cannot move fields in front of system fields.")
      End If
   End Sub

   ''' <summary>
   ''' The field is notified only after the base insert succeeds, and only when this collection has
   ''' a parent table. A collection built with a Nothing parent inserts without notifying.
   ''' </summary>
   Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As ApplicationCreator.Field)
      MyBase.InsertItem(index, item)
      If Me.Parent IsNot Nothing Then
         item.NotifyAddedToTable()
      End If
   End Sub

#Region "Public Sub Document(ByVal doc As HtmlDocumenter)"

#Region "Private Sub DocumentFieldsByType(ByVal doc As HtmlDocumenter)"

   ''' <summary>
   ''' Groups fields by runtime class name in sorted order. It first writes an index list with
   ''' per-group counts, then one nested section per group. The bookmark built at 112 must match the
   ''' one at 120, or the index links break.
   ''' </summary>
   Private Sub DocumentFieldsByType(ByVal doc As HtmlDocumenter)
      Dim fieldsByTypeBookmark As String = String.Concat("Table_", Me.Parent.Name, "_FieldsByType")
      doc.Bookmark(fieldsByTypeBookmark)
      doc.Heading("Fields by Type")

      ' The query is deferred, so it is re-evaluated each time it is enumerated (at 108, 110 and
      ' 119).
      Dim fieldsByType = From f In Me Group f By TypeName = f.GetType().Name Into Fields = Group Order By TypeName
      doc.FirstLetterLinkList(fieldsByTypeBookmark, From g In fieldsByType Select g.TypeName)
      doc.ListBegin()
      For Each typeAndFields In fieldsByType
         doc.FirstLetterBookmark(typeAndFields.TypeName)
         ' The count uses the N0 format, so a group of 1234 fields shows as "<TypeName> (1,234)"
         ' with the current culture's group separator.
         doc.BookmarkLinkListEntry(String.Concat("Table_", Me.Parent.Name, "_FieldsByType_", typeAndFields.TypeName), _
                                   String.Format("{0} ({1:N0})", typeAndFields.TypeName, typeAndFields.Fields.Count()))
      Next
      doc.ListEnd()
      doc.FirstLetterLinksFinished()

      doc.IncreaseHeadingLevel()
      For Each typeAndFields In fieldsByType
         Dim anchorText As String = String.Concat("Table_", Me.Parent.Name, "_FieldsByType_", typeAndFields.TypeName)
         doc.Bookmark(anchorText)
         doc.Heading(typeAndFields.TypeName)

         doc.FirstLetterLinkList(anchorText, From f In typeAndFields.Fields Select f.Name)

         doc.ListBegin()
         For Each f In From field In typeAndFields.Fields Order By field.Name
            doc.ListEntryBegin()
            doc.FirstLetterBookmark(f.Name)
            ' Links to the bookmark written in Document's Field Details table, built from the
            ' field's own Parent name.
            doc.BookmarkLink(String.Concat("Table_", f.Parent.Name, "_Field_", f.Name), doc.GetNamedObjectText(f, False, False))
            doc.Text(" (")
            ' Renders either " (nullable)" or " (not nullable)".
            If Not f.IsNullable Then
               doc.Text("not ")
            End If
            doc.Text("nullable)")
            doc.ListEntryEnd()
         Next
         doc.ListEnd()
         doc.FirstLetterLinksFinished()
      Next
      doc.DecreaseHeadingLevel()
   End Sub

#End Region

#Region "Private Sub DocumentFieldsBySqlType(ByVal doc As HtmlDocumenter)"

   ''' <summary>
   ''' Same layout as DocumentFieldsByType, but grouped by SqlServerMainTypeName, and each entry
   ''' also names the field's class.
   ''' </summary>
   Private Sub DocumentFieldsBySqlType(ByVal doc As HtmlDocumenter)
      Dim fieldsBySqlTypeBookmark As String = String.Concat("Table_", Me.Parent.Name, "_FieldsBySqlType")
      doc.Bookmark(fieldsBySqlTypeBookmark)
      doc.Heading("Fields by SQL Server Type")

      Dim fieldsByType = From f In Me Group f By TypeName = f.SqlServerMainTypeName Into Fields = Group Order By TypeName
      doc.FirstLetterLinkList(fieldsBySqlTypeBookmark, From g In fieldsByType Select g.TypeName)
      doc.ListBegin()
      For Each typeAndFields In fieldsByType
         doc.FirstLetterBookmark(typeAndFields.TypeName)
         doc.BookmarkLinkListEntry(String.Concat("Table_", Me.Parent.Name, "_FieldsBySqlType_", typeAndFields.TypeName), _
                                   String.Format("{0} ({1:N0})", typeAndFields.TypeName, typeAndFields.Fields.Count()))
      Next
      doc.ListEnd()
      doc.FirstLetterLinksFinished()

      doc.IncreaseHeadingLevel()
      For Each typeAndFields In fieldsByType
         Dim anchorText As String = String.Concat("Table_", Me.Parent.Name, "_FieldsBySqlType_", typeAndFields.TypeName)
         doc.Bookmark(anchorText)
         doc.Heading(typeAndFields.TypeName)

         doc.FirstLetterLinkList(anchorText, From f In typeAndFields.Fields Select f.Name)

         doc.ListBegin()
         For Each f In From field In typeAndFields.Fields Order By field.Name
            doc.ListEntryBegin()
            doc.FirstLetterBookmark(f.Name)
            doc.BookmarkLink(String.Concat("Table_", f.Parent.Name, "_Field_", f.Name), doc.GetNamedObjectText(f, False, False))
            doc.Text(" (")
            ' An entry reads like "Name (ClassName, not nullable)".
            doc.Text(f.GetType().Name)
            doc.Text(", ")
            If Not f.IsNullable Then
               doc.Text("not ")
            End If
            doc.Text("nullable)")
            doc.ListEntryEnd()
         Next
         doc.ListEnd()
         doc.FirstLetterLinksFinished()
      Next
      doc.DecreaseHeadingLevel()
   End Sub

#End Region

   ''' <summary>
   ''' Writes sections in this order: overview list, native fields, supplement fields, field
   ''' details, by name, by friendly name, by class, and by SQL type. The outer IncreaseHeadingLevel
   ''' is balanced by the DecreaseHeadingLevel at the end.
   ''' </summary>
   Public Sub Document(ByVal doc As HtmlDocumenter)
      doc.IncreaseHeadingLevel()

      doc.Bookmark(String.Concat("Table_", Me.Parent.Name, "_Fields"))
      ' InvariantCulture keeps the count as plain digits regardless of the current culture.
      doc.Heading(String.Format(System.Globalization.CultureInfo.InvariantCulture, "Field Overview ({0})", Me.Count))
      doc.ListBegin()
      doc.BookmarkLinkListEntry(String.Concat("Table_", Me.Parent.Name, "_Fields_NativeFields"), "Native Fields")
      ' The same condition guards the supplement section at 233, so the link and its bookmark
      ' target are written together or not at all.
      If Me.Parent.SupplementFieldViews.Count > 0 Then
         doc.BookmarkLinkListEntry(String.Concat("Table_", Me.Parent.Name, "_Fields_SupplementFields"), "Supplement Fields")
      End If
      doc.ListEnd()

#Region "Native Fields"
      ' Native and supplement sections sit one level deeper. Level 239 restores the level, so
      ' Field Details is a sibling of Field Overview.
      doc.IncreaseHeadingLevel()

      Dim fieldsAnchorText As String
      doc.Bookmark(String.Concat("Table_", Me.Parent.Name, "_Fields_NativeFields"))
      doc.Heading("Native Fields")
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Field")
      doc.TableCell("IsNullable")
      doc.TableCell("FieldType")
      doc.TableCell("UserInterface")
      doc.TableRowEnd()
      For Each field In Me
         ' Runs before each field's row is opened, so anything it writes precedes that row in the
         ' table.
         HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, field)

         doc.TableRowBegin()
         doc.TableCellBegin()
         doc.BookmarkLink(String.Concat("Table_", Me.Parent.Name, "_Field_", field.Name), doc.GetNamedObjectText(field, False, False))
         doc.TableCellEnd()
         doc.TableCell(field.IsNullable.ToString())
         doc.TableCell(field.GetType().Name)
         doc.TableCell(field.UserInterface.ToString())
         doc.TableRowEnd()
      Next
      doc.TableEnd()

      If Me.Parent.SupplementFieldViews.Count > 0 Then
         doc.Bookmark(String.Concat("Table_", Me.Parent.Name, "_Fields_SupplementFields"))
         doc.Heading("Supplement Fields")
         Me.Parent.DocumentSupplementFieldOverview(doc, Me.Parent.SupplementFieldViews)
      End If

      doc.DecreaseHeadingLevel()
#End Region

      doc.Bookmark(String.Concat("Table_", Me.Parent.Name, "_FieldDetails"))
      doc.Heading("Field Details")
      doc.TableBegin()
      doc.TableRowBegin()
      doc.TableCell("Field")
      doc.TableCell("Type")
      doc.TableCell("Nullable")
      doc.TableCell("Settings")
      doc.TableCell("Persisted CHECK expression")
      doc.TableRowEnd()
      For Each field In Me
         HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, field)

         doc.TableRowBegin()
         doc.TableCellBegin()
         ' This is the sole target of every "Table_<table>_Field_<field>" link in the other
         ' sections. Changing this format requires changing every link site.
         doc.Bookmark(String.Concat("Table_", field.Parent.Name, "_Field_", field.Name))
         doc.NamedObject(field, False, False)
         doc.TableCellEnd()
         doc.TableCell(field.GetType().Name)
         doc.TableCell(field.IsNullable.ToString())
         doc.TableCellBegin()
         doc.ListBegin()
         ' The field's settings are written between ListBegin and ListEnd, so they land as list
         ' entries inside one cell.
         field.DocumentSettings(doc)
         doc.ListEnd()
         doc.TableCellEnd()
         ' A fresh builder per field keeps CHECK expressions from accumulating across rows. The
         ' column is bracketed, so field Age is passed as "[Age]".
         Dim builder = New ConditionBuilder()
         field.AddSqlServerCheckExpression(builder, String.Concat("[", field.Name, "]"))
         doc.TableCell(builder.ToString())
         doc.TableRowEnd()
      Next
      doc.TableEnd()

      fieldsAnchorText = String.Concat("Table_", Me.Parent.Name, "_FieldsByName")
      doc.Bookmark(fieldsAnchorText)
      doc.Heading("Fields by Name")
      doc.FirstLetterLinkList(fieldsAnchorText, From f In Me Select f.Name)

      doc.ListBegin()
      For Each field In From f As Field In Me Order By f.Name
         doc.FirstLetterBookmark(field.Name)
         doc.BookmarkLinkListEntry(String.Concat("Table_", field.Parent.Name, "_Field_", field.Name), doc.GetNamedObjectText(field, False, False))
      Next
      doc.ListEnd()
      doc.FirstLetterLinksFinished()

      fieldsAnchorText = String.Concat("Table_", Me.Parent.Name, "_FieldsByFriendlyName")
      doc.Bookmark(fieldsAnchorText)
      doc.Heading("Fields by Friendly Name")
      doc.FirstLetterLinkList(fieldsAnchorText, From f In Me Select f.FriendlyName)
      doc.ListBegin()
      For Each f As Field In From fld In Me Order By fld.FriendlyName
         doc.FirstLetterBookmark(f.FriendlyName)
         doc.BookmarkLinkListEntry(String.Concat("Table_", f.Parent.Name, "_Field_", f.Name), doc.GetNamedObjectText(f, True, False))
      Next
      doc.ListEnd()
      doc.FirstLetterLinksFinished()

      ' The type-grouped sections come last. They stay inside the outer heading level, which is
      ' lowered again just below.
      DocumentFieldsByType(doc)
      DocumentFieldsBySqlType(doc)

      doc.DecreaseHeadingLevel()
   End Sub
#End Region

   Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
   End Sub

End Class
