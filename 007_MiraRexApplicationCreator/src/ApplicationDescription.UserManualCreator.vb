' Builds a German-language HTML user manual from an application description and writes it to a
' file. CreateManual stores the description and a new documenter in shared fields, then calls the
' writers in a fixed order: intro, table of contents, important and other master forms, reports,
' and tool commands. Every writer reads those two fields, so CreateManual must set them before any
' writer runs. The table of contents links to bookmarks that CreateManual, WriteMasterForms and
' WriteProcedures place, so names and filters must match on both sides. Heading levels are raised
' and lowered in pairs, and the nested documenter keeps them at level 6 or below.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Diagnostics.CodeAnalysis
Imports MiraRex.Utilities

Partial Public Class ApplicationDescription

    Partial Private Class UserManualCreator
        Inherits MarshalByRefObject

#Region "Fields and constructors"

        ' Used by almost all methods

        ' The generated document

#End Region


#Region "Writing parts of the document"

        ''' <summary>
        ''' Writes a nested list with one outer entry per submenu and, under it, bookmark links to
        ''' each procedure. Only AutoOffer procedures are included; reports = True selects Report
        ''' usage, False selects every other usage. The filter and grouping repeat those in
        ''' WriteProcedures, so each link finds its bookmark.
        ''' </summary>
        Private Sub WriteProceduresTableOfContents(ByVal heading As String, ByVal reports As Boolean)
            ' Group By returns one group per distinct AutoOfferSubmenu value; procedures with an
            ' empty submenu share a single group.
            Dim groupedProcedures = _
                From procedure In myDescription.Database.Procedures.Where( _
                        Function(procedure) _
                            procedure.AutoOffer AndAlso _
                            (procedure.Usage = ProcedureUsage.Report) = reports) _
                Group By procedure.AutoOfferSubmenu _
                         Into Group

            ' With no matching procedure, nothing is written, so the caller's link entry is not
            ' followed by an empty list.
            If (From submenu In groupedProcedures
                Select submenu).FirstOrDefault Is Nothing Then Exit Sub

            myDoc.ListBegin()
            For Each submenu In groupedProcedures
                ' An empty submenu name becomes a generic label built from the heading, for
                ' example "Allgemeine Berichte" for reports.
                If submenu.AutoOfferSubmenu.Length > 0 Then
                    myDoc.ListEntry(submenu.AutoOfferSubmenu)
                Else
                    myDoc.ListEntry("Allgemeine " & heading)
                End If

                myDoc.ListBegin()
                For Each procedure In submenu.Group
                    ' The link target "Procedure_" & Name must equal the bookmark that
                    ' WriteProcedures writes for the same procedure.
                    myDoc.BookmarkLinkListEntry("Procedure_" & procedure.Name, procedure.FriendlyName)
                Next
                myDoc.ListEnd()
            Next
            myDoc.ListEnd()
        End Sub

        ''' <summary>
        ''' The title is set one heading level deeper, and the level is restored right away. Each
        ''' top-level entry links to a bookmark that CreateManual places before the matching
        ''' section, and its sub-list is written directly after it.
        ''' </summary>
        Private Sub WriteTableOfContents()
            myDoc.IncreaseHeadingLevel()
            myDoc.Heading("Inhaltsverzeichnis")
            myDoc.DecreaseHeadingLevel()
            myDoc.ListBegin()

            myDoc.BookmarkLinkListEntry("ImportantMasterForms", "Haupt-Eingabeformulare")
            WriteMasterFormsTableOfContents(True)
            myDoc.BookmarkLinkListEntry("UnimportantMasterForms", "Weitere Eingabeformulare")
            WriteMasterFormsTableOfContents(False)

            myDoc.BookmarkLinkListEntry("Reports", "Berichte")
            WriteProceduresTableOfContents("Berichte", True)
            myDoc.BookmarkLinkListEntry("ToolsCommands", "Extras-Befehle")
            WriteProceduresTableOfContents("Extras-Befehle", False)
            myDoc.ListEnd()
        End Sub

        ''' <summary>
        ''' Writes a two-column table of name and description, one row per field. friendlyNames is
        ''' read in parallel with fields through the counter i, so it needs at least as many
        ''' entries, in the same order. Each description is one German sentence built from three
        ''' parts: an opening, a type and constraint phrase, and an ending. isReadOnly = True forces
        ''' the display-only wording even for editable fields.
        ''' </summary>
        <SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")> _
        Private Sub WriteFields(ByVal caption As String, ByVal fields As IEnumerable(Of Field), ByVal friendlyNames As String(), _
                                ByVal isReadOnly As Boolean)
            myDoc.TableBegin()
            myDoc.TableRowBegin()
            myDoc.TableCell(caption)
            myDoc.TableCell("Beschreibung")
            myDoc.TableRowEnd()

            ' i starts at 0 by default and points into friendlyNames for the current field.
            Dim i As Integer
            For Each field In fields
                myDoc.TableRowBegin()
                myDoc.TableCell(friendlyNames(i))
                i += 1
                myDoc.TableCellBegin()

                ' Write a short introduction to the field
                Dim isReference = (TypeOf field Is ReferenceField)
                ' Editable input gets an imperative: "Wählen Sie" (choose) for references, "Geben
                ' Sie" (enter) for other fields. Otherwise the sentence describes what the field
                ' holds.
                If field.UserInterface = Field.UserInterfaceOption.Editable AndAlso Not isReadOnly Then
                    If isReference Then
                        myDoc.Text("Wählen Sie ")
                    Else
                        myDoc.Text("Geben Sie ")
                    End If
                Else
                    ' The read-only wording mentions that the field may be empty only when it is
                    ' nullable.
                    If field.IsNullable Then
                        myDoc.Text("Dieses Feld ist leer oder ")
                    Else
                        myDoc.Text("Dieses Feld ")
                    End If
                    If isReference Then
                        myDoc.Text("verweist auf ")
                    Else
                        myDoc.Text("enthält ")
                    End If
                End If

                ' Write the field type and constraints
                If TypeOf field Is EnumerationField Then
                    myDoc.Text("einen der Werte ")
                    Dim first = True
                    With DirectCast(field, EnumerationField).Entries
                        ' The last entry is found by reference so that " oder " comes before it.
                        ' Entries A, B and C give "A, B oder C", two entries give "A oder B", and
                        ' one entry gives just "A".
                        Dim lastEntry = .Item(.Count - 1)
                        For Each entry In DirectCast(field, EnumerationField).Entries
                            If first Then
                                first = False
                            ElseIf entry Is lastEntry Then
                                myDoc.Text(" oder ")
                            Else
                                myDoc.Text(", ")
                            End If
                            ' Only the entry's name is set in italics; its optional description
                            ' follows upright in parentheses.
                            myDoc.ToggleItalic()
                            myDoc.Text(entry.FriendlyName)
                            myDoc.ToggleItalic()
                            If entry.Description.Length > 0 Then
                                myDoc.Text(" (" & entry.Description & ")")
                            End If
                        Next
                    End With
                ElseIf TypeOf field Is BooleanField Then
                    myDoc.Text("einen Wert durch Ankreuzen")
                ElseIf TypeOf field Is NumericField Then
                    ' The bounds go through the field's own FormatValue, so they appear in the
                    ' same format the application uses for values.
                    myDoc.Text(String.Format("eine Zahl zwischen {0} und {1}", _
                        field.FormatValue(Nothing, True, DirectCast(field, NumericField).UntypedMinValue), _
                        field.FormatValue(Nothing, True, DirectCast(field, NumericField).UntypedMaxValue)))
                ElseIf TypeOf field Is DateTimeField Then
                    myDoc.Text(String.Format("ein Datum zwischen {0} und {1}", _
                        field.FormatValue(Nothing, True, DirectCast(field, DateTimeField).MinValue), _
                        field.FormatValue(Nothing, True, DirectCast(field, DateTimeField).MaxValue)))
                ElseIf TypeOf field Is StringField Then
                    Dim sf = DirectCast(field, StringField)
                    ' Equal minimum and maximum lengths give the "genau" (exactly) wording. N0
                    ' formats with group separators and no decimals.
                    If sf.MinLength = sf.MaxLength Then
                        myDoc.Text(String.Format("genau {0:N0} Zeichen", sf.MinLength))
                    Else
                        myDoc.Text(String.Format("zwischen {0:N0} und {1:N0} Zeichen", sf.MinLength, sf.MaxLength))
                    End If
                ElseIf isReference Then
                    ' A reference is described by the friendly name of its master table, in
                    ' italics.
                    myDoc.Text("einen Datensatz der Datei ")
                    myDoc.ToggleItalic()
                    myDoc.Text(DirectCast(field, ReferenceField).MasterTable.FriendlyName)
                    myDoc.ToggleItalic()
                ElseIf TypeOf field Is FileAttachmentField Then
                    myDoc.Text("ein Dokument")
                ElseIf TypeOf field Is BitmapAttachmentField Then
                    With DirectCast(field, BitmapAttachmentField)
                        myDoc.Text(String.Format("ein Bild (es wird automatisch auf maximal {0:N0} * {1:N0} Bildpunkte skaliert)", _
                                   .MaxBitmapWidth, .MaxBitmapHeight))
                    End With
                Else
                    ' Fallback for any field type not matched above.
                    myDoc.Text("einen Wert")
                End If

                ' Write the remaining requirements and descriptions
                If field.UserInterface = Field.UserInterfaceOption.Editable AndAlso Not isReadOnly Then
                    ' For non-reference fields, " ein" completes the verb "Geben Sie … ein". For
                    ' example, an editable nullable string of 1 to 50 characters reads "Geben Sie
                    ' zwischen 1 und 50 Zeichen ein oder lassen Sie das Feld frei."
                    If Not isReference Then myDoc.Text(" ein")
                    If field.IsNullable Then
                        myDoc.Text(" oder lassen Sie das Feld frei.")
                    Else
                        myDoc.Text(". Dies ist ein Pflichtfeld.")
                    End If
                Else
                    myDoc.Text(".")
                End If
                ' The display-only note appears for VisibleReadOnly fields or when the whole table
                ' is read-only. Other non-editable options get only the period written above.
                If field.UserInterface = Field.UserInterfaceOption.VisibleReadOnly Or isReadOnly Then _
                    myDoc.Text(" Dieses Feld wird nur angezeigt, kann aber nicht geändert werden.")
                ' The field's own description, if any, is added after the generated sentence,
                ' separated by a space.
                If field.Description.Length > 0 Then
                    myDoc.Text(" ")
                    myDoc.Text(field.Description)
                End If

                myDoc.TableCellEnd()
                myDoc.TableRowEnd()
            Next

            myDoc.TableEnd()
        End Sub

        ''' <summary>
        ''' Lists the table's indexes with more than one field, ordered by field count and then by
        ''' name, as combinations that must be unique. Single-field indexes are not mentioned.
        ''' </summary>
        Private Sub WriteIndexes(ByVal table As Table)
            Dim indexes = (From index In table.Indexes Where index.Fields.Count > 1 Order By index.Fields.Count, index.Name)
            ' Without such an index, no paragraph or list is written.
            If indexes.FirstOrDefault Is Nothing Then Exit Sub
            myDoc.Paragraph("Sie können in dieser Datei nicht mehrere Datensätze mit denselben Werten in folgenden Feldern speichern, da diese Kombinationen eindeutig sein müssen:")
            myDoc.ListBegin()
            For Each index In indexes
                myDoc.ListEntryBegin()
                Dim first As Boolean = True
                myDoc.ToggleItalic()
                For Each indexField In index.Fields
                    ' The field names of one index are joined with commas, and italics cover the
                    ' whole list.
                    If first Then first = False Else myDoc.Text(", ")
                    myDoc.Text(indexField.Field.FriendlyName)
                Next
                myDoc.ToggleItalic()
                myDoc.ListEntryEnd()
            Next
            myDoc.ListEnd()
        End Sub

        ''' <summary>
        ''' Describes a form and, recursively, its detail forms. The heading level goes up on entry
        ''' and down at the end, so each detail form sits one level below its parent. A detail
        ''' form's ReferenceField, its link to the parent record, is left out of the field list
        ''' together with the primary key. For a master form it is Nothing, so only the primary key
        ''' is removed.
        ''' </summary>
        Private Sub WriteForm(ByVal dataForm As DataFormBase)
            myDoc.IncreaseHeadingLevel()
            Dim referenceField As ReferenceField
            If TypeOf dataForm Is DetailForm Then
                myDoc.Heading("Unterformular " & dataForm.FriendlyName)
                referenceField = DirectCast(dataForm, DetailForm).ReferenceField
            Else
                myDoc.Heading(dataForm.FriendlyName)
                referenceField = Nothing
            End If
            ' The table description is written as running text before the paragraph that follows.
            If dataForm.Table.Description.Length > 0 Then
                myDoc.Text(dataForm.Table.Description)
                myDoc.Text(" ")
            End If

            ' A report detail form gets only one sentence naming its parent, with no field table,
            ' indexes or detail forms.
            If TypeOf dataForm Is ReportDetailForm Then
                myDoc.Paragraph(String.Format("Hier werden in Berichtsform Details zum Formular {0} angezeigt.", DirectCast(dataForm, ReportDetailForm).Parent.FriendlyName))
            Else
                myDoc.Paragraph("Die folgenden Felder werden in diesem Formular angezeigt:")
                Dim table = dataForm.Table

                ' The query is deferred and is enumerated twice, once for the names array and once
                ' inside WriteFields. Both passes yield the same order, so each name lines up with
                ' its field.
                Dim fields = (From field In table.Fields Where Not (field Is referenceField OrElse field Is table.PrimaryKeyField))
                WriteFields("Feld", fields, fields.Select(Function([field]) field.FriendlyName).ToArray(), False)
                WriteIndexes(table)

                ' The introduction naming this form is written only if there is at least one
                ' detail form; each detail form is then described recursively.
                If dataForm.DetailForms.Count > 0 Then
                    myDoc.ParagraphBegin()
                    myDoc.Text("Zu jedem Datensatz im Formular ")
                    myDoc.ToggleItalic()
                    myDoc.Text(dataForm.FriendlyName)
                    myDoc.ToggleItalic()
                    myDoc.Text(" können Sie folgende Daten erfassen:")
                    myDoc.ParagraphEnd()
                    For Each childForm In dataForm.DetailForms
                        WriteForm(childForm)
                    Next
                End If
            End If

            myDoc.DecreaseHeadingLevel()
        End Sub

        ''' <summary>
        ''' Important forms keep the order of the description; the other forms are sorted by
        ''' friendly name.
        ''' </summary>
        Private Function GetMasterForms(ByVal isImportant As Boolean) As IEnumerable(Of MasterForm)
            Dim forms = myDescription.MasterForms.Where(Function(form) form.IsImportant = isImportant)
            If isImportant Then
                Return forms
            Else
                Return forms.OrderBy(Function(form) form.FriendlyName)
            End If
        End Function


        ''' <summary>
        ''' Writes one heading section. Each form is preceded by a horizontal line and a "Form_"
        ''' &amp; Name bookmark.
        ''' </summary>
        Private Sub WriteMasterForms(ByVal heading As String, ByVal intro As String, ByVal isImportant As Boolean)
            myDoc.IncreaseHeadingLevel()
            myDoc.Heading(heading)
            myDoc.Paragraph(intro)

            For Each masterForm In GetMasterForms(isImportant)
                myDoc.HorizontalLine()
                myDoc.Bookmark("Form_" & masterForm.Name)
                WriteForm(masterForm)
            Next

            myDoc.DecreaseHeadingLevel()
        End Sub

        ''' <summary>
        ''' Describes either the input parameters or all other parameters. A reference parameter is
        ''' skipped when its master table appears among the database's ArbitraryRestrictions tables.
        ''' Non-input parameters are passed as read-only, so they are described as display-only.
        ''' </summary>
        Private Sub WriteParameters(ByVal procedure As Procedure, ByVal intro As String, ByVal inputParameters As Boolean)
            If Not procedure.Parameters Is Nothing Then
                Dim parameters = procedure.Parameters.Where( _
                        Function(parameter) (parameter.Direction = ParameterDirection.Input) = inputParameters)

                Dim relevantParameters = parameters.Where( _
                    Function(parameter) _
                        Not (TypeOf (parameter.Template) Is ReferenceField) OrElse _
                        Not (myDescription.Database.ArbitraryRestrictions). _
                            Select(Function(ar) ar.Table). _
                            Contains(DirectCast(parameter.Template, ReferenceField).MasterTable))

                ' The intro and table are written only when at least one relevant parameter
                ' remains.
                If relevantParameters.FirstOrDefault Is Nothing = False Then
                    myDoc.Paragraph(intro)
                    ' Each parameter's Template field supplies the type and constraint text, while
                    ' the names come from the parameter's own FriendlyName.
                    WriteFields("Parameter", relevantParameters.Select(Function(parameter) parameter.Template), relevantParameters.Select(Function(parameter) parameter.FriendlyName).ToArray(), Not inputParameters)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the procedure sections using the same filter and grouping as
        ''' WriteProceduresTableOfContents. Headings nest three levels deep: section, submenu and
        ''' procedure. Every IncreaseHeadingLevel has a matching DecreaseHeadingLevel, so the level
        ''' after the call equals the level before it. Each procedure gets a "Procedure_" &amp; Name
        ''' bookmark for the table-of-contents links.
        ''' </summary>
        <SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")> _
        Private Sub WriteProcedures(ByVal heading As String, ByVal reports As Boolean)
            Dim groupedProcedures = _
                From procedure In myDescription.Database.Procedures.Where( _
                        Function(procedure) _
                            procedure.AutoOffer AndAlso _
                            (procedure.Usage = ProcedureUsage.Report) = reports) _
                Group By procedure.AutoOfferSubmenu _
                         Into Group

            If (From submenu In groupedProcedures
                Select submenu).FirstOrDefault Is Nothing Then Exit Sub

            myDoc.IncreaseHeadingLevel()
            myDoc.Heading(heading)
            For Each submenu In groupedProcedures
                Dim submenuHeading As String
                If submenu.AutoOfferSubmenu.Length > 0 Then
                    submenuHeading = submenu.AutoOfferSubmenu
                Else
                    submenuHeading = "Allgemeine " & heading
                End If

                myDoc.IncreaseHeadingLevel()
                myDoc.Heading(submenuHeading)

                For Each procedure In submenu.Group
                    myDoc.HorizontalLine()
                    myDoc.Bookmark("Procedure_" & procedure.Name)
                    myDoc.IncreaseHeadingLevel()
                    myDoc.Heading(procedure.FriendlyName)
                    If procedure.Description.Length > 0 Then
                        myDoc.Paragraph(procedure.Description)
                    End If

                    ' Inputs come first, then the results shown after the command has run.
                    WriteParameters(procedure, "Geben Sie folgende Parameter an:", True)
                    WriteParameters(procedure, "Folgende Informationen sehen Sie nach Abschluss des Befehls:", False)

                    myDoc.DecreaseHeadingLevel()
                Next

                myDoc.DecreaseHeadingLevel()
            Next
            myDoc.DecreaseHeadingLevel()
        End Sub


        ''' <summary>
        ''' Both arguments are checked before the shared fields are set, and the fields must be set
        ''' before any writer runs. Each bookmark is placed just before its section so the
        ''' table-of-contents links land there. Finish is called before GetHtml, and WriteAllText
        ''' creates the target file or replaces it.
        ''' </summary>
        Public Sub CreateManual(ByVal description As ApplicationDescription, ByVal targetFileName As String)
            If description Is Nothing Then Throw New ArgumentNullException("description")
            ' An empty file name is also rejected with ArgumentNullException.
            If String.IsNullOrEmpty(targetFileName) Then Throw New ArgumentNullException("targetFileName")

            myDescription = description

            myDoc = New ManualHtmlDocumenter(myDescription.Name)

            WriteIntro()
            WriteTableOfContents()

            myDoc.Bookmark("ImportantMasterForms")
            WriteMasterForms("Haupt-Eingabeformulare", "Die folgenden Formulare finden Sie im Datei-Menü und ggf. auch im Aufgabenblatt:", True)
            myDoc.Bookmark("UnimportantMasterForms")
            WriteMasterForms("Eingabeformulare für weitere Dateien", "Die folgenden Formulare finden Sie unter Datei/Alle Dateien:", False)

            myDoc.Bookmark("Reports")
            WriteProcedures("Berichte", True)
            myDoc.Bookmark("ToolsCommands")
            WriteProcedures("Extras-Befehle", False)

            myDoc.Finish()
            System.IO.File.WriteAllText(targetFileName, myDoc.GetHtml())
        End Sub

#End Region

#Region "Nested type ManualHtmlDocumenter"

        ''' <summary>
        ''' An HTML documenter that keeps headings at level 6 or below and turns italics on and off
        ''' with a single method.
        ''' </summary>
        Private Class ManualHtmlDocumenter
            Inherits MiraRex.Utilities.HtmlDocumenter

            ''' <summary>
            ''' Counts increases that were ignored at level 6, so the matching decreases can be
            ''' ignored too.
            ''' </summary>
            Private myIgnoredHeadingIncreases As Integer
            Private myIsItalicActive As Boolean

            Public Sub New(ByVal title As String)
                MyBase.New(title, True, Nothing)
            End Sub

            Public Overrides Sub IncreaseHeadingLevel()
                ' At level 6, an increase is only counted. For example, at level 6 two increases
                ' set the counter to 2 and leave the level at 6. The next two decreases bring the
                ' counter back to 0, and only a third decrease lowers the level to 5.
                If MyBase.HeadingLevel = 6 Then
                    myIgnoredHeadingIncreases += 1
                Else
                    MyBase.IncreaseHeadingLevel()
                End If
            End Sub

            Public Overrides Sub DecreaseHeadingLevel()
                ' Pending ignored increases are used up first, which keeps increases and decreases
                ' balanced.
                If myIgnoredHeadingIncreases > 0 Then
                    myIgnoredHeadingIncreases -= 1
                Else
                    MyBase.DecreaseHeadingLevel()
                End If
            End Sub

            ''' <summary>
            ''' Each pair of calls opens and then closes one i element. The flag records whether an
            ''' element is currently open.
            ''' </summary>
            Public Sub ToggleItalic()
                If myIsItalicActive Then
                    MyBase.EndTag("i")
                    myIsItalicActive = False
                Else
                    MyBase.BeginTag("i")
                    myIsItalicActive = True
                End If
            End Sub
        End Class

#End Region

    End Class

End Class
