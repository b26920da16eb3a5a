Imports System.Collections.ObjectModel
Imports System.Globalization
Imports MiraRex.Utilities

''' <summary>
''' Represents a <see cref="ProcedureCollection">ProcedureCollection</see>.
''' </summary>
Public Class ProcedureCollection
	Inherits NamedObjectCollection(Of DatabaseDefinition, Procedure)
	Implements ICheckable

#Region "Initialization"
	''' <summary>
	''' Initializes the instance.
	''' </summary>
	Public Sub New(ByVal checkChanges As Boolean, ByVal parent As DatabaseDefinition)
		' Both arguments go straight to the base collection. The parent given here is later
		' reached as Me.Parent, and its own Parent supplies the roles listed in the documentation.
		MyBase.New(checkChanges, parent)
	End Sub

#End Region

#Region "Public methods"
	''' <summary>
	''' Adds an instance of a object that inherits from <see cref="Procedure">Procedure</see> to the collection.
	''' </summary>
	''' <param name="name">The name of the procedure.</param>
	''' <param name="usage">The usage of the procedure.</param>
	''' <returns>The newly created instance of a object that inherits from <see cref="Procedure">Procedure</see>.</returns>
	Public Overloads Function Add(ByVal name As String, ByVal usage As ProcedureUsage) As Procedure
		' The procedure is constructed here and passed to the base Add, whose result is returned,
		' so the caller gets the instance that was placed in the collection.
		Return MyBase.Add(New Procedure(name, usage))
	End Function

	''' <summary>
	''' Adds an instance of a object that inherits from <see cref="Procedure">Procedure</see> to the collection.
	''' </summary>
	''' <param name="name">The name of the procedure.</param>
	''' <param name="text">The text of the procedure.</param>
	''' <param name="usage">The usage of the procedure.</param>
	''' <returns>The newly created instance of a object that inherits from <see cref="Procedure">Procedure</see>.</returns>
	Public Overloads Function Add(ByVal name As String, ByVal text As String, ByVal usage As ProcedureUsage) As Procedure
		' Same as the two-argument overload, but the procedure is created with its text already
		' set.
		Return MyBase.Add(New Procedure(name, text, usage))
	End Function

	''' <summary>
	''' Searches for all occurrences of a special <see cref="ProcedureUsage">ProcedureUsage</see> and
	''' returns them as a array of type <see cref="Procedure">Procedure</see>.
	''' </summary>
	''' <param name="usage">A instance of the <see cref="ProcedureUsage">ProcedureUsage</see> enumeration that specifies what should be searched for.</param>
	''' <returns>A array of type <see cref="Procedure">Procedure</see>.</returns>
	Public Function FindAll(ByVal usage As ProcedureUsage) As Procedure()
		' Scans the whole collection in enumeration order. When nothing matches, the result is an
		' empty array rather than Nothing.
		Dim result As New List(Of Procedure)

		For Each item As Procedure In Me
			If item.Usage = usage Then
				result.Add(item)
			End If
		Next item

		Return result.ToArray()
	End Function
	''' <summary>
	''' Checks this collection for internal consistency.
	''' </summary>
	''' <exception cref="CheckFailedException">Check failed.</exception>
	Public Sub Check() Implements ICheckable.Check
		' Procedures are checked one after another, so the first procedure whose Check throws
		' stops the loop and later procedures are not checked.
		For Each item As Procedure In Me
			item.Check()
		Next item
	End Sub
#End Region

#Region "Documentation"
	''' <summary>
	''' Writes two alphabetical indexes of one procedure's parameters. Both indexes link to the same
	''' detail bookmark, which is keyed by the parameter Name even in the friendly-name list. For
	''' procedure "GetUser" and parameter "Id", both entries target
	''' "Procedure_GetUser_Parameter_Id".
	''' </summary>
	Private Sub DocumentParametersByNameAndFriendlyName(ByVal doc As HtmlDocumenter, ByVal procedure As Procedure)
		Dim bookmark As String = "Procedure_" & procedure.Name & "_ParametersByName"
		doc.Bookmark(bookmark)
		doc.Heading("Parameters by Name")
		' The letter list receives the names unsorted, while the entries below are sorted. Each
		' entry calls FirstLetterBookmark before its link, and FirstLetterLinksFinished closes the
		' sequence after ListEnd; every index in this file follows that same order.
		doc.FirstLetterLinkList(bookmark, From para As ProcedureParameter In procedure.Parameters Select para.Name)

		doc.ListBegin()
		For Each parameter As ProcedureParameter In From parameter1 As ProcedureParameter In procedure.Parameters Order By parameter1.Name
			doc.FirstLetterBookmark(parameter.Name)
			doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_Parameter_" & parameter.Name, doc.GetNamedObjectText(parameter, False, False))
		Next parameter
		doc.ListEnd()
		doc.FirstLetterLinksFinished()

		bookmark = "Procedure_" & procedure.Name & "_ParametersByFriendlyName"
		doc.Bookmark(bookmark)
		doc.Heading("Parameters by Friendly Name")
		doc.FirstLetterLinkList(bookmark, From para As ProcedureParameter In procedure.Parameters Select para.FriendlyName)

		doc.ListBegin()
		For Each parameter As ProcedureParameter In From parameter1 As ProcedureParameter In procedure.Parameters Order By parameter1.FriendlyName
			doc.FirstLetterBookmark(parameter.FriendlyName)
			' True puts the friendly name first in the link text, matching this list's sort order;
			' the link target still uses Name.
			doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_Parameter_" & parameter.Name, doc.GetNamedObjectText(parameter, True, False))
		Next parameter
		doc.ListEnd()
		doc.FirstLetterLinksFinished()

	End Sub

	''' <summary>
	''' Groups the parameters by the short CLR type name of their Template. It writes a summary list
	''' with counts, then one nested section per type that lists its parameters by name with their
	''' nullability.
	''' </summary>
	Private Sub DocumentParametersByType(ByVal doc As HtmlDocumenter, ByVal proc As Procedure)
		Dim bookmark As String = "Procedure_" & proc.Name & "_ParametersByType"
		doc.Bookmark(bookmark)
		doc.Heading("Parameters by Type")

		' The query is deferred and is enumerated three times below; each pass re-runs the
		' grouping and yields the same order because of the Order By.
		Dim Query = From para As ProcedureParameter In proc.Parameters
					Group By TypeName = para.Template.GetType().Name Into Parameters = Group
					Order By TypeName

		doc.FirstLetterLinkList(bookmark, From g In Query Select g.TypeName)
		doc.ListBegin()
		For Each entry In Query
			doc.FirstLetterBookmark(entry.TypeName)
			' The link target must equal the per-type bookmark built in the second loop. "{1:N0}"
			' formats the count with the current culture's group separators, so a type with 3
			' parameters reads "<type> (3)".
			doc.BookmarkLinkListEntry("Procedure_" & proc.Name & "_ParametersByType_" & entry.TypeName, String.Format("{0} ({1:N0})", entry.TypeName, entry.Parameters.Count()))
		Next entry
		doc.ListEnd()
		doc.FirstLetterLinksFinished()

		' Per-type sections sit one level below "Parameters by Type"; the matching
		' DecreaseHeadingLevel follows the loop.
		doc.IncreaseHeadingLevel()
		For Each entry In Query
			bookmark = "Procedure_" & proc.Name & "_ParametersByType_" & entry.TypeName
			doc.Bookmark(bookmark)
			doc.Heading(entry.TypeName)
			doc.FirstLetterLinkList(bookmark, From para As ProcedureParameter In entry.Parameters Select para.Name)

			doc.ListBegin()
			For Each parameter As ProcedureParameter In From p As ProcedureParameter In entry.Parameters Order By p.Name
				doc.ListEntryBegin()
				doc.FirstLetterBookmark(parameter.Name)
				doc.BookmarkLink("Procedure_" & proc.Name & "_Parameter_" & parameter.Name, doc.GetNamedObjectText(parameter, False, False))
				doc.Text(" (")
				' Completes the suffix as either " (nullable)" or " (not nullable)".
				If Not parameter.Template.IsNullable Then
					doc.Text("not ")
				End If
				doc.Text("nullable)")
				doc.ListEntryEnd()
			Next parameter
			doc.ListEnd()
			doc.FirstLetterLinksFinished()
		Next entry
		doc.DecreaseHeadingLevel()
	End Sub

	''' <summary>
	''' Works like DocumentParametersByType, but groups by Template.SqlServerMainTypeName. Each
	''' entry also shows the template's CLR type name, because one SQL Server type can be backed by
	''' several template types.
	''' </summary>
	Private Sub DocumentParametersBySqlType(ByVal doc As HtmlDocumenter, ByVal proc As Procedure)
		Dim bookmark As String = "Procedure_" & proc.Name & "_ParametersBySqlType"
		doc.Bookmark(bookmark)
		doc.Heading("Parameters by SQL Server Type")

		Dim Query = From para As ProcedureParameter In proc.Parameters
					Group By TypeName = para.Template.SqlServerMainTypeName Into Parameters = Group
					Order By TypeName

		doc.FirstLetterLinkList(bookmark, From g In Query Select g.TypeName)
		doc.ListBegin()
		For Each entry In Query
			doc.FirstLetterBookmark(entry.TypeName)
			doc.BookmarkLinkListEntry("Procedure_" & proc.Name & "_ParametersBySqlType_" & entry.TypeName, String.Format("{0} ({1:N0})", entry.TypeName, entry.Parameters.Count()))
		Next entry
		doc.ListEnd()
		doc.FirstLetterLinksFinished()

		doc.IncreaseHeadingLevel()
		For Each entry In Query
			bookmark = "Procedure_" & proc.Name & "_ParametersBySqlType_" & entry.TypeName
			doc.Bookmark(bookmark)
			doc.Heading(entry.TypeName)
			doc.FirstLetterLinkList(bookmark, From para As ProcedureParameter In entry.Parameters Select para.Name)

			doc.ListBegin()
			For Each parameter As ProcedureParameter In From p As ProcedureParameter In entry.Parameters Order By p.Name
				doc.ListEntryBegin()
				doc.FirstLetterBookmark(parameter.Name)
				doc.BookmarkLink("Procedure_" & proc.Name & "_Parameter_" & parameter.Name, doc.GetNamedObjectText(parameter, False, False))
				doc.Text(" (")
				' Entries read "<name> (<CLR type>, nullable)" or "<name> (<CLR type>, not
				' nullable)".
				doc.Text(parameter.Template.GetType().Name)
				doc.Text(", ")
				If Not parameter.Template.IsNullable Then
					doc.Text("not ")
				End If
				doc.Text("nullable)")
				doc.ListEntryEnd()
			Next parameter
			doc.ListEnd()
			doc.FirstLetterLinksFinished()
		Next entry
		doc.DecreaseHeadingLevel()
	End Sub

	''' <summary>
	''' Writes the name index of all procedures, then a full section for each one in the sorted
	''' order. An empty collection yields only the heading and "No procedures.", with no
	''' per-procedure sections.
	''' </summary>
	Private Sub DocumentProcedureDetails(ByVal doc As HtmlDocumenter, ByVal sortedProcedures As Procedure())
		'Table of Contents
		'''''''''''''''''''
		doc.Bookmark("ProceduresByName")
		doc.Heading(String.Format(CultureInfo.InvariantCulture, "Procedures by Name ({0})", Me.Count))
		If Me.Count = 0 Then
			doc.Paragraph("No procedures.")
		Else
			doc.FirstLetterLinkList("ProceduresByName", From p As Procedure In sortedProcedures Select p.Name)

			doc.ListBegin()
			For Each procedure As Procedure In sortedProcedures
				doc.FirstLetterBookmark(procedure.Name)
				' Targets the "Procedure_" & name bookmark written at the start of each
				' procedure's section below; the other index sections link to the same bookmark.
				doc.BookmarkLinkListEntry("Procedure_" & procedure.Name, procedure.Name)
			Next procedure
			doc.ListEnd()
			doc.FirstLetterLinksFinished()

			'Table content
			'''''''''''''''
			For Each procedure As Procedure In sortedProcedures
				' The level is raised here and again before the subsections. The two
				' DecreaseHeadingLevel calls at the end of the loop body undo both, so each
				' iteration starts at the same level.
				doc.IncreaseHeadingLevel()
				doc.Bookmark("Procedure_" & procedure.Name)
				doc.HeadingBegin()
				doc.Text(procedure.Name)
				' The friendly name is added in parentheses only when it differs from the name.
				If procedure.Name <> procedure.FriendlyName Then
					doc.Text(" (" & procedure.FriendlyName & ")")
				End If
				doc.HeadingEnd()

				doc.ListBegin()
				doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_Settings", "Settings")
				doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_PermittedRoles", "Permitted Roles")

				' When Parameters is Nothing, all parameter links and sections are omitted. With
				' zero parameters, the overview and detail links still appear and their sections
				' print "(None)". The four index links are added only when the index sections will
				' actually be written, which happens only for at least one parameter.
				If procedure.Parameters IsNot Nothing Then
					doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_ParameterOverview", String.Format("Parameter Overview ({0:N0})", procedure.Parameters.Count))
					doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_Parameters", String.Format("Parameter Details ({0:N0})", procedure.Parameters.Count))
					If procedure.Parameters.Count > 0 Then
						doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_ParametersByName", "Parameters by Name")
						doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_ParametersByFriendlyName", "Parameters by Friendly Name")
						doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_ParametersByType", "Parameters by Type")
						doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_ParametersBySqlType", "Parameters by SQL Server Type")
					End If
				End If

				' The Text link is always listed, because the Text section is written for every
				' procedure.
				doc.BookmarkLinkListEntry("Procedure_" & procedure.Name & "_Text", "Text")
				doc.ListEnd()

				doc.IncreaseHeadingLevel()
				doc.Bookmark("Procedure_" & procedure.Name & "_Settings")
				doc.Heading("Settings")
				doc.ListBegin()
				doc.DocumentPublicProperties(procedure)
				doc.ListEnd()

				doc.Bookmark("Procedure_" & procedure.Name & "_PermittedRoles")
				' The heading shows the number of permission entries, while the table below has
				' one row per role in RolesByName order.
				doc.Heading(String.Format(CultureInfo.InvariantCulture, "Permitted Roles ({0})", procedure.Permissions.Count))
				doc.TableBegin()
				doc.TableRowBegin()
				doc.TableCell("Permission")
				doc.TableCell("Role")
				doc.TableRowEnd()
				' A role gets "X" when it is in the set granted Operations.SelectFromAllTables on
				' this procedure; every other role gets "-".
				Dim grantedRoles As SimpleRolesCollection = procedure.Permissions.GrantedRoles(Operations.SelectFromAllTables)
				For Each role As Role In Me.Parent.Parent.RolesByName
					doc.TableRowBegin()
					If grantedRoles.Contains(role) Then
						doc.TableCell("X")
					Else
						doc.TableCell("-")
					End If
					doc.TableCellBegin()
					' The "RolePermission_" bookmarks are not written by this class.
					doc.BookmarkLink("RolePermission_" & role.Name, doc.GetNamedObjectText(role, False, False))
					doc.TableCellEnd()
					doc.TableRowEnd()
				Next role
				doc.TableEnd()

				If procedure.Parameters IsNot Nothing Then
					'Parameter overview
					doc.Bookmark("Procedure_" & procedure.Name & "_ParameterOverview")
					doc.Heading(String.Format(CultureInfo.InvariantCulture, "Parameter Overview ({0})", procedure.Parameters.Count))
					If procedure.Parameters.Count = 0 Then
						doc.Paragraph("(None)")
					Else
						doc.TableBegin()
						doc.TableRowBegin()
						doc.TableCell("Name")
						doc.TableCell("Index")
						doc.TableCell("Direction")
						doc.TableCell("Type")
						doc.TableCell("IsNullable")
						doc.TableRowEnd()

						' The Index column is the zero-based position in the parameters'
						' enumeration order, so the third parameter shows "2".
						Dim place As Int32 = 0
						For Each parameter As ProcedureParameter In procedure.Parameters
							HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, parameter)
							HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, parameter.Template)
							doc.TableRowBegin()
							doc.TableCellBegin()
							' The overview links to the detail row, and the detail table owns the
							' bookmark.
							doc.BookmarkLink("Procedure_" & procedure.Name & "_Parameter_" & parameter.Name, doc.GetNamedObjectText(parameter, False, False))
							doc.TableCellEnd()
							doc.TableCell(place.ToString("N0"))
							doc.TableCell(parameter.Direction.ToString())
							doc.TableCell(parameter.Template.GetType().Name)
							doc.TableCell(parameter.Template.IsNullable.ToString())
							doc.TableRowEnd()
							place += 1
						Next parameter
						doc.TableEnd()
					End If
					'Parameter details
					doc.Bookmark("Procedure_" & procedure.Name & "_Parameters")
					doc.Heading(String.Format(CultureInfo.InvariantCulture, "Parameter Details ({0})", procedure.Parameters.Count))
					If procedure.Parameters.Count = 0 Then
						doc.Paragraph("(None)")
					Else
						doc.TableBegin()
						doc.TableRowBegin()
						doc.TableCell("Name")
						doc.TableCell("Index")
						doc.TableCell("Direction")
						doc.TableCell("Type")
						doc.TableCell("IsNullable")
						doc.TableCell("Settings")
						doc.TableCell("Persistable CHECK expression")
						doc.TableRowEnd()

						Dim place As Int32 = 0
						For Each parameter As ProcedureParameter In procedure.Parameters
							HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, parameter)
							HintTypes.FieldGroupingHint.DocumentTextInTableCell(doc, parameter.Template)
							doc.TableRowBegin()
							doc.TableCellBegin()
							doc.Bookmark("Procedure_" & procedure.Name & "_Parameter_" & parameter.Name)
							doc.NamedObject(parameter, False, False)
							doc.TableCellEnd()
							doc.TableCell(place.ToString("N0"))
							doc.TableCell(parameter.Direction.ToString())
							Dim fieldTemplate As Field = parameter.Template
							doc.TableCell(fieldTemplate.GetType().Name)
							doc.TableCell(fieldTemplate.IsNullable.ToString())
							doc.TableCellBegin()
							doc.ListBegin()
							doc.SettingListEntry("Parameter Description", parameter.Description)
							fieldTemplate.DocumentSettings(doc)
							doc.ListEnd()
							doc.TableCellEnd()
							' A fresh ConditionBuilder is created for each parameter. The template
							' adds its check condition against the bracketed parameter name, for
							' example "[Amount]" for a parameter named Amount, and the builder's
							' text fills the cell.
							Dim where As New ConditionBuilder()
							fieldTemplate.AddSqlServerCheckExpression(where, "[" & parameter.Name & "]")
							doc.TableCell(where.ToString())
							fieldTemplate = Nothing
							doc.TableRowEnd()

							place += 1
						Next parameter
						doc.TableEnd()

						' The index sections are written only in this non-empty branch, which
						' matches the condition under which their links were listed.
						DocumentParametersByNameAndFriendlyName(doc, procedure)
						DocumentParametersByType(doc, procedure)
						DocumentParametersBySqlType(doc, procedure)
					End If
				End If

				'Text
				'''''
				doc.Bookmark("Procedure_" & procedure.Name & "_Text")
				doc.Heading("Text")
				' Text is read through Length, so it must not be Nothing here. An empty string
				' prints "(None)" instead of a code block.
				If procedure.Text.Length = 0 Then
					doc.Paragraph("(None)")
				Else
					doc.Code(procedure.Text)
				End If

				doc.DecreaseHeadingLevel()
				doc.DecreaseHeadingLevel()
			Next procedure
		End If
	End Sub

	''' <summary>
	''' Lists every procedure sorted by friendly name. Each entry puts the friendly name first in
	''' its text and links to the same name-keyed procedure bookmark.
	''' </summary>
	Private Sub DocumentProceduresByFriendlyName(ByVal doc As HtmlDocumenter)
		doc.Bookmark("ProceduresByFriendlyName")
		doc.Heading("Procedures by Friendly Name")
		If Me.Count = 0 Then
			doc.ParagraphIfNotEmpty("No procedures.")
		Else
			doc.FirstLetterLinkList("ProceduresByFriendlyName", From p As Procedure In Me Select p.FriendlyName)
			doc.ListBegin()
			For Each procedure As Procedure In From procedure1 As Procedure In Me Order By procedure1.FriendlyName
				doc.FirstLetterBookmark(procedure.FriendlyName)
				doc.BookmarkLinkListEntry("Procedure_" & procedure.Name, doc.GetNamedObjectText(procedure, True, False))
			Next procedure
			doc.ListEnd()
			doc.FirstLetterLinksFinished()
		End If
	End Sub

	''' <summary>
	''' Groups the presorted procedures by Usage in enum order and writes a summary list of links.
	''' It then writes one section per usage, listing its procedures by name.
	''' </summary>
	Private Sub DocumentProceduresByUsage(ByVal doc As HtmlDocumenter, ByVal sortedProcedures As Procedure())
		doc.Bookmark("ProceduresByUsage")
		doc.Heading("Procedures by Usage")
		If Me.Count = 0 Then
			doc.Paragraph("No procedures.")
		Else
			' Build a query
			Dim query = From p As Procedure In sortedProcedures
						Group By Usage = p.Usage Into Group
						Order By Usage

			doc.ListBegin()
			For Each entry In query
				' Three procedures with Usage Report produce "Report (3)", linking to
				' "ProceduresByUsage_Report".
				doc.BookmarkLinkListEntry("ProceduresByUsage_" & entry.Usage.ToString(), String.Format("{0} ({1:N0})", entry.Usage.ToString(), entry.Group.Count()))
			Next entry
			doc.ListEnd()

			doc.IncreaseHeadingLevel()
			For Each entry In query
				Dim bookmark As String = "ProceduresByUsage_" & entry.Usage.ToString()
				doc.Bookmark(bookmark)
				doc.Heading(String.Format("{0} ({1:N0})", entry.Usage.ToString(), entry.Group.Count()))

				doc.FirstLetterLinkList(bookmark, From p As Procedure In entry.Group Select p.Name)
				doc.ListBegin()
				For Each procedure As Procedure In From proc As Procedure In entry.Group Order By proc.Name
					doc.FirstLetterBookmark(procedure.Name)
					doc.BookmarkLinkListEntry("Procedure_" & procedure.Name, procedure.Name)
				Next procedure
				doc.ListEnd()
				doc.FirstLetterLinksFinished()
			Next entry
			doc.DecreaseHeadingLevel()
		End If
	End Sub

	''' <summary>
	''' Groups procedures by the full CLR type name of each object, so subclasses of Procedure form
	''' separate groups. The summary link and the section bookmark are built from the same prefix
	''' and type name, so they match.
	''' </summary>
	Private Sub DocumentProceduresByType(ByVal doc As HtmlDocumenter, ByVal sortedProcedures As Procedure())
		doc.Bookmark("ProceduresByType")
		doc.Heading("Procedures by Type")
		If Me.Count = 0 Then
			doc.Paragraph("No procedures.")
		Else
			' Build a query
			Dim query = From p As Procedure In sortedProcedures
						Group By Type = p.GetType().FullName Into Group
						Order By Type

			doc.ListBegin()
			For Each entry In query
				doc.BookmarkLinkListEntry("ProceduresByUsage_" & entry.Type, String.Format("{0} ({1:N0})", entry.Type, entry.Group.Count()))
			Next entry
			doc.ListEnd()

			doc.IncreaseHeadingLevel()
			For Each entry In query
				Dim bookmark As String = "ProceduresByUsage_" & entry.Type
				doc.Bookmark(bookmark)
				doc.Heading(String.Format("{0} ({1:N0})", entry.Type, entry.Group.Count()))

				doc.FirstLetterLinkList(bookmark, From p As Procedure In entry.Group Select p.Name)
				doc.ListBegin()
				For Each procedure As Procedure In From proc As Procedure In entry.Group Order By proc.Name
					doc.FirstLetterBookmark(procedure.Name)
					doc.BookmarkLinkListEntry("Procedure_" & procedure.Name, procedure.Name)
				Next procedure
				doc.ListEnd()
				doc.FirstLetterLinksFinished()
			Next entry
			doc.DecreaseHeadingLevel()
		End If
	End Sub

	''' <summary>
	''' Writes one table of procedures ordered by RealizationOrder. Within each order, server
	''' functions come first, then the "(All View Objects)" marker at order 0, then SelectView, then
	''' ServerInlineTableFunction, then every other usage. Because the four filters cover all
	''' usages, each procedure appears exactly once.
	''' </summary>
	Private Sub DocumentProceduresByRealizationOrder(ByVal doc As HtmlDocumenter)
		doc.Bookmark("ProceduresByRealizationOrder")
		doc.Heading("Procedures by Realization Order")
		If Me.Count = 0 Then
			doc.Paragraph("No procedures.")
		Else
			'Compute min and max value
			Dim min As Int32 = (From proc As Procedure In Me Select proc.RealizationOrder).Min()
			Dim max As Int32 = (From proc As Procedure In Me Select proc.RealizationOrder).Max()
			' Clamping min to at most 0 and max to at least 0 keeps order 0, and its marker row,
			' inside the loop. Orders {2, 5} give the range 0 to 5; orders {-1, 3} give -1 to 3.
			If min > 0 Then
				min = 0
			End If
			If max < 0 Then
				max = 0
			End If

			doc.TableBegin()
			doc.TableRowBegin()
			doc.TableCell("Order")
			doc.TableCell("Usage")
			doc.TableCell("Procedure")
			doc.TableRowEnd()

			Dim i As Int32
			' Each value in the range rescans the whole collection, so orders that no procedure
			' uses simply produce no rows.
			For i = min To max
				DocumentProcedures(doc, i, ProcedureUsage.ServerFunction)
				If i = 0 Then
					doc.TableRowBegin()
					doc.TableCell("0")
					doc.TableCell(String.Empty)
					doc.TableCell("(All View Objects)")
					doc.TableRowEnd()
				End If
				DocumentProcedures(doc, i, ProcedureUsage.SelectView)
				DocumentProcedures(doc, i, ProcedureUsage.ServerInlineTableFunction)
				For Each procedure As Procedure In Me
					If procedure.Usage <> ProcedureUsage.SelectView AndAlso procedure.Usage <> ProcedureUsage.ServerFunction AndAlso procedure.Usage <> ProcedureUsage.ServerInlineTableFunction AndAlso procedure.RealizationOrder = i Then
						ProcedureCollection.DocumentProcedure(doc, procedure)
					End If
				Next procedure
			Next i
			doc.TableEnd()
		End If
	End Sub
	''' <summary>
	''' Writes rows for procedures matching both the order and the usage, in the collection's
	''' enumeration order rather than sorted.
	''' </summary>
	Private Sub DocumentProcedures(ByVal doc As HtmlDocumenter, ByVal realizationOrder As Int32, ByVal usage As ProcedureUsage)
		For Each procedure As Procedure In Me
			If procedure.RealizationOrder = realizationOrder AndAlso procedure.Usage = usage Then
				DocumentProcedure(doc, procedure)
			End If
		Next procedure
	End Sub

	''' <summary>
	''' Writes one row with the formatted order, the usage name and a link to the procedure's
	''' section.
	''' </summary>
	Private Shared Sub DocumentProcedure(ByVal doc As HtmlDocumenter, ByVal proc As Procedure)
		doc.TableRowBegin()
		doc.TableCell(proc.RealizationOrder.ToString("N0"))
		doc.TableCell(proc.Usage.ToString())
		doc.TableCellBegin()
		doc.BookmarkLink("Procedure_" & proc.Name, doc.GetNamedObjectText(proc, False, False))
		doc.TableCellEnd()
		doc.TableRowEnd()
	End Sub

	''' <summary>
	''' The sorted array is computed once and shared by the three sections that take it; the other
	''' sections enumerate or sort the collection themselves. The opening IncreaseHeadingLevel is
	''' balanced by the final DecreaseHeadingLevel.
	''' </summary>
	Public Sub Document(ByVal doc As HtmlDocumenter)
		'Sort procedures
		Dim sortedProcedures As Procedure() = Me.GetItemsSortedByUniqueProperty()

		doc.IncreaseHeadingLevel()

		DocumentProcedureDetails(doc, sortedProcedures)
		DocumentProceduresByFriendlyName(doc)
		DocumentProceduresByUsage(doc, sortedProcedures)
		DocumentProceduresByType(doc, sortedProcedures)
		DocumentProceduresByRealizationOrder(doc)

		DocumentSpecialProcedures(doc, "ToolsProcedures", "Tools Procedures", False)
		DocumentSpecialProcedures(doc, "ReportProcedures", "Report Procedures", True)
		DocumentProcedurePermissionOverview(doc)

		'Global Parameter Reference
		doc.IncreaseHeadingLevel()
		' The four parameter reference tables sit one level below this heading.
		doc.Heading("Global Procedure Parameters Reference")
		' Flattens every parameter of every procedure whose Parameters is not Nothing, sorted by
		' parameter name and then by procedure name, and passes the result as a single ungrouped
		' table.
		DocumentProcedureParameters(doc, "ProcedureParametersByName", "Procedure Parameters by Name", (From proc In Me Where proc.Parameters IsNot Nothing From para In proc.Parameters Order By para.Name, proc.Name Select para), False, True)
		DocumentProcedureParameters(doc, "ProcedureParametersByFriendlyName", "Procedure Parameters by Friendly Name", (From proc In Me Where proc.Parameters IsNot Nothing From para In proc.Parameters Order By para.FriendlyName, proc.FriendlyName Select para), True, True)

		' Groups parameters by the template's full type name. Item1 carries the group key, and the
		' parameters are ordered by name and then by owning procedure name. The template-type
		' column is turned off because the group heading already names the type.
		DocumentProcedureParameters(doc, "ProcedureParametersByTemplateType", "Procedure Parameters by Template Type", (From Procedure In Me Where Procedure.Parameters IsNot Nothing From Parameter In Procedure.Parameters Select Parameter, GroupName = Parameter.Template.GetType().FullName Order By GroupName, Parameter.Name, Parameter.Parent.Name Group By GroupName Into Group Select New Tuple(Of String, IEnumerable(Of ProcedureParameter))(Group.First().GroupName, From item In Group Select item.Parameter)), False, False)
		' Groups by SQL Server main type name and keeps the template-type column, since one group
		' can mix template types.
		DocumentProcedureParameters(doc, "ProcedureParametersBySqlServerType", "Procedure Parameters by SQL Server Type", (From Procedure In Me Where Procedure.Parameters IsNot Nothing From Parameter In Procedure.Parameters Select Parameter, GroupName = Parameter.Template.SqlServerMainTypeName Order By GroupName, Parameter.Name, Parameter.Parent.Name Group By GroupName Into Group Select New Tuple(Of String, IEnumerable(Of ProcedureParameter))(Group.First().GroupName, From item In Group Select item.Parameter)), False, True)
		doc.DecreaseHeadingLevel()

		doc.DecreaseHeadingLevel()
	End Sub

	''' <summary>
	''' Wraps a flat sequence in one group with an empty key. The grouped overload therefore writes
	''' neither a group link list nor a group heading, and the table follows the main heading
	''' directly.
	''' </summary>
	Private Sub DocumentProcedureParameters(ByVal doc As HtmlDocumenter, ByVal bookmarkName As String, ByVal heading As String, ByVal parameters As IEnumerable(Of ProcedureParameter), ByVal friendlyNameFirst As Boolean, ByVal showTemplateTypeColumn As Boolean)
		DocumentProcedureParameters(doc, bookmarkName, heading, New [Tuple](Of String, IEnumerable(Of ProcedureParameter))() {New [Tuple](Of String, IEnumerable(Of ProcedureParameter))(String.Empty, parameters)}, friendlyNameFirst, showTemplateTypeColumn)
	End Sub
	Private Sub DocumentProcedureParameters(ByVal doc As HtmlDocumenter, ByVal bookmarkName As String, ByVal heading As String, ByVal parameterGroups As IEnumerable(Of Tuple(Of String, IEnumerable(Of ProcedureParameter))), ByVal friendlyNameFirst As Boolean, ByVal showTemplateTypeColumn As Boolean)
		doc.Bookmark(bookmarkName)
		doc.Heading(heading)
		' The groups are materialized once so they can be counted and enumerated twice. A single
		' group with no parameters still produces a table with only its header row.
		Dim groupArray As Tuple(Of String, IEnumerable(Of ProcedureParameter))() = parameterGroups.ToArray()
		If groupArray.Length = 0 Then
			doc.Paragraph("(None)")
		Else
			' Only the first group's key decides whether the link list is written. Each link
			' targets bookmarkName & "_" & key, which is the same string used for the group
			' bookmarks below.
			If groupArray(0).Item1.Length > 0 Then
				doc.ListBegin()
				For Each item As [Tuple](Of String, IEnumerable(Of ProcedureParameter)) In groupArray
					doc.BookmarkLinkListEntry(String.Concat(bookmarkName, "_", item.Item1), item.Item1)
				Next item
				doc.ListEnd()
			End If
			doc.IncreaseHeadingLevel()

			For Each parameterGroup As [Tuple](Of String, IEnumerable(Of ProcedureParameter)) In groupArray
				If parameterGroup.Item1.Length > 0 Then
					doc.Bookmark(String.Concat(bookmarkName, "_", parameterGroup.Item1))
					doc.Heading(parameterGroup.Item1)
				End If

				doc.TableBegin()
				doc.TableRowBegin()
				doc.TableCell("Parameter")
				doc.TableCell("Procedure")
				doc.TableCell("IsNullable")
				If showTemplateTypeColumn Then
					doc.TableCell("Template Type")
				End If
				doc.TableCell("SQL Server Type")
				doc.TableRowEnd()

				For Each parameter As ProcedureParameter In parameterGroup.Item2
					doc.TableRowBegin()

					doc.TableCellBegin()
					' friendlyNameFirst changes only the link text; both targets are keyed by
					' Name.
					doc.BookmarkLink("Procedure_" & parameter.Parent.Name & "_Parameter_" & parameter.Name, doc.GetNamedObjectText(parameter, friendlyNameFirst, False))
					doc.TableCellEnd()
					doc.TableCellBegin()
					doc.BookmarkLink("Procedure_" & parameter.Parent.Name, doc.GetNamedObjectText(parameter.Parent, friendlyNameFirst, False))
					doc.TableCellEnd()

					doc.TableCell(parameter.Template.IsNullable.ToString())
					If showTemplateTypeColumn Then
						doc.TableCell(parameter.Template.GetType().Name)
					End If
					' The row shows the full SqlServerTypeName, while the grouping in Document
					' uses SqlServerMainTypeName.
					doc.TableCell(parameter.Template.SqlServerTypeName)

					doc.TableRowEnd()
				Next parameter
				doc.TableEnd()
			Next parameterGroup
			doc.DecreaseHeadingLevel()
		End If
	End Sub

	''' <summary>
	''' Builds a matrix with one row per procedure and one column per role, both sorted by name;
	''' roles come from Roles here rather than RolesByName. An empty collection returns after
	''' "(None)" without a table, even when roles exist.
	''' </summary>
	Private Sub DocumentProcedurePermissionOverview(ByVal doc As HtmlDocumenter)
		doc.Bookmark("ProcedurePermissionOverview")
		doc.Heading("Procedure Permission Overview")
		If Me.Count = 0 Then
			doc.Paragraph("(None)")
			Return
		End If

		doc.TableBegin()
		doc.TableRowBegin()
		doc.TableCell("Procedure")
		For Each role As Role In From r As Role In Me.Parent.Parent.Roles Order By r.Name
			doc.TableCellBegin()
			doc.BookmarkLink("RolePermission_" & role.Name, role.Name)
			doc.TableCellEnd()
		Next role
		doc.TableRowEnd()
		For Each procedure As Procedure In From p As Procedure In Me Order By p.Name
			doc.TableRowBegin()
			doc.TableCellBegin()
			doc.BookmarkLink("Procedure_" & procedure.Name, procedure.Name)
			doc.TableCellEnd()
			For Each role As Role In From r As Role In Me.Parent.Parent.Roles Order By r.Name
				' The lookup can yield Nothing for a role with no entry, which is checked before
				' PermissionSet is read, so such roles show "-".
				Dim rp As RolePermission = procedure.Permissions(role)
				If rp IsNot Nothing AndAlso rp.PermissionSet(Operations.SelectFromAllTables) Then
					doc.TableCell("X")
				Else
					doc.TableCell("-")
				End If
			Next role
			doc.TableRowEnd()
		Next procedure
		doc.TableEnd()
	End Sub

#Region "DocumentSpecialProcedures(doc, bookmark, heading, reports)"
	''' <summary>
	''' Keeps only AutoOffer procedures. With reports True it keeps those with Usage Report, and
	''' with False it keeps every other usage. The result is grouped by submenu label.
	''' </summary>
	Private Sub DocumentSpecialProcedures(ByVal doc As HtmlDocumenter, ByVal bookmark As String, ByVal heading As String, ByVal reports As Boolean)
		doc.Bookmark(bookmark)
		Dim FilteredProcedures As List(Of Procedure) = (From proc As Procedure In Me Where proc.AutoOffer AndAlso (proc.Usage = ProcedureUsage.Report) = reports).ToList()

		If FilteredProcedures.Count = 0 Then
			doc.Heading(heading)
			doc.Paragraph("(None)")
		Else
			doc.Heading(String.Format("{0} ({1:N0})", heading, FilteredProcedures.Count))
			' An empty AutoOfferSubmenu gives the label "Without Submenu", anything else gives
			' "Submenu: <name>". IIf evaluates both branches before choosing one. Groups keep the
			' order in which their labels first appear, and they are not sorted.
			Dim procedureGroups = (From proc As Procedure In FilteredProcedures Group By Submenu = CStr(IIf(proc.AutoOfferSubmenu.Length = 0, "Without Submenu", "Submenu: " & proc.AutoOfferSubmenu)) Into Procedures = Group).ToList()
			doc.ListBegin()
			For Each group In procedureGroups
				' Group bookmarks are the section bookmark followed by the group's position in the
				' list, such as "ToolsProcedures0" and "ToolsProcedures1". The second loop
				' rebuilds the same strings so the links resolve.
				doc.BookmarkLinkListEntry(String.Concat(bookmark, procedureGroups.IndexOf(group).ToString()), String.Format("{0} ({1:N0})", group.Submenu, group.Procedures.Count()))
			Next group
			doc.ListEnd()
			doc.IncreaseHeadingLevel()
			For Each group In procedureGroups
				Dim groupBookmark As String = String.Concat(bookmark, procedureGroups.IndexOf(group).ToString())
				doc.Bookmark(groupBookmark)
				doc.Heading(String.Format("{0} ({1:N0})", group.Submenu, group.Procedures.Count()))

				doc.ListBegin()
				' Procedures within a group keep the collection's enumeration order and show the
				' friendly name first.
				For Each procedure As Procedure In group.Procedures
					doc.BookmarkLinkListEntry("Procedure_" & procedure.Name, doc.GetNamedObjectText(procedure, True, False))
				Next procedure
				doc.ListEnd()
			Next group
			doc.DecreaseHeadingLevel()
		End If
	End Sub
#End Region
#End Region
End Class
