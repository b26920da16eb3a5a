' Holds the supplement field views of a table and creates each one together with its database
' procedure. Each Add overload validates its arguments and adds a new SelectView procedure to the
' database reached through a permitted role. It grants that procedure SelectFromAllTables to every
' given role, and only then wraps it in a SupplementFieldView and hands it to the base collection,
' whose key type is Procedure. Check validates each view in turn, Document writes the HTML section
' for the owning table, and FindResultField searches the result fields of all views.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization

Imports MiraRex.Utilities
Imports MiraRex.Utilities.Collections

''' <summary>
''' Represents the collection of <see cref="SupplementFieldView">SupplementFieldViews</see>
''' that a <see cref="Table">Table</see> contains.
''' </summary>
''' <seealso cref="TableActionBaseCollection"></seealso>
Public Class SupplementFieldViewCollection
	Inherits UniquePropertyItemsCollection(Of Procedure, SupplementFieldView)
	Implements ICheckable
	Implements IDocumentAsProperty

#Region "Construction/destruction"

	''' <summary>
	''' Creates a new instance of <see cref="SupplementFieldViewCollection">SupplementFieldViewCollection</see>.
	''' </summary>
	Public Sub New(ByVal checkChanges As Boolean)
		MyBase.new(checkChanges)
	End Sub

#End Region

	''' <summary>
	''' Stops at the first view whose Check throws; the views after it are not checked.
	''' </summary>
	Public Sub Check() Implements ICheckable.Check
		For Each version As SupplementFieldView In Me
			version.Check()
		Next version
	End Sub

	''' <summary>
	''' Overload taking an explicit primary-key column name and several roles. The database comes
	''' from the first role's parent, and every role is then granted on that one procedure. An empty
	''' role sequence or an empty resultFields is rejected with ArgumentNullException, the same as
	''' Nothing.
	''' </summary>
	Public Overloads Function Add(ByVal viewName As String, ByVal sqlSelectStatement As String, ByVal primaryKeyFieldName As String, ByVal permittedRoles As IEnumerable(Of Role), ByVal ParamArray resultFields As Field()) As SupplementFieldView
		If String.IsNullOrEmpty(viewName) Then Throw New ArgumentNullException("viewName")
		If String.IsNullOrEmpty(sqlSelectStatement) Then Throw New ArgumentNullException("sqlSelectStatement")
		If String.IsNullOrEmpty(primaryKeyFieldName) Then Throw New ArgumentNullException("primaryKeyFieldName")
		If permittedRoles Is Nothing OrElse permittedRoles.Count = 0 Then Throw New ArgumentNullException("permittedRoles")
		If resultFields Is Nothing OrElse resultFields.Length = 0 Then Throw New ArgumentNullException("resultFields")

		Dim view As Procedure = permittedRoles.First.Parent.Database.Procedures.Add(viewName, sqlSelectStatement, ProcedureUsage.SelectView)
		For Each grantedRole As Role In permittedRoles
			view.Permissions.Grant(grantedRole, Operations.SelectFromAllTables)
		Next grantedRole
		Return MyBase.Add(New SupplementFieldView(view, primaryKeyFieldName, resultFields))
	End Function

	''' <summary>
	''' Single-role form of the overload above; the role's parent supplies the database.
	''' </summary>
	Public Overloads Function Add(ByVal viewName As String, ByVal sqlSelectStatement As String, ByVal primaryKeyFieldName As String, ByVal permittedRole As Role, ByVal ParamArray resultFields As Field()) As SupplementFieldView
		If String.IsNullOrEmpty(viewName) Then Throw New ArgumentNullException("viewName")
		If String.IsNullOrEmpty(sqlSelectStatement) Then Throw New ArgumentNullException("sqlSelectStatement")
		If String.IsNullOrEmpty(primaryKeyFieldName) Then Throw New ArgumentNullException("primaryKeyFieldName")
		If permittedRole Is Nothing Then Throw New ArgumentNullException("permittedRole")
		If resultFields Is Nothing OrElse resultFields.Length = 0 Then Throw New ArgumentNullException("resultFields")

		Dim view As Procedure = permittedRole.Parent.Database.Procedures.Add(viewName, sqlSelectStatement, ProcedureUsage.SelectView)
		view.Permissions.Grant(permittedRole, Operations.SelectFromAllTables)
		Return MyBase.Add(New SupplementFieldView(view, primaryKeyFieldName, resultFields))
	End Function

	''' <summary>
	''' Without a primary-key name, the view is built with the constructor that sets the name to
	''' "ID".
	''' </summary>
	Public Overloads Function Add(ByVal viewName As String, ByVal sqlSelectStatement As String, ByVal permittedRoles As IEnumerable(Of Role), ByVal ParamArray resultFields As Field()) As SupplementFieldView
		If String.IsNullOrEmpty(viewName) Then Throw New ArgumentNullException("viewName")
		If String.IsNullOrEmpty(sqlSelectStatement) Then Throw New ArgumentNullException("sqlSelectStatement")
		If permittedRoles Is Nothing OrElse permittedRoles.Count = 0 Then Throw New ArgumentNullException("permittedRoles")
		If resultFields Is Nothing OrElse resultFields.Length = 0 Then Throw New ArgumentNullException("resultFields")

		Dim view As Procedure = permittedRoles.First.Parent.Database.Procedures.Add(viewName, sqlSelectStatement, ProcedureUsage.SelectView)
		For Each grantedRole As Role In permittedRoles
			view.Permissions.Grant(grantedRole, Operations.SelectFromAllTables)
		Next grantedRole
		Return MyBase.Add(New SupplementFieldView(view, resultFields))
	End Function

	''' <summary>
	''' Single-role form with the "ID" primary key.
	''' </summary>
	Public Overloads Function Add(ByVal viewName As String, ByVal sqlSelectStatement As String, ByVal permittedRole As Role, ByVal ParamArray resultFields As Field()) As SupplementFieldView
		If String.IsNullOrEmpty(viewName) Then Throw New ArgumentNullException("viewName")
		If String.IsNullOrEmpty(sqlSelectStatement) Then Throw New ArgumentNullException("sqlSelectStatement")
		If permittedRole Is Nothing Then Throw New ArgumentNullException("permittedRole")
		If resultFields Is Nothing OrElse resultFields.Length = 0 Then Throw New ArgumentNullException("resultFields")

		Dim view As Procedure = permittedRole.Parent.Database.Procedures.Add(viewName, sqlSelectStatement, ProcedureUsage.SelectView)
		view.Permissions.Grant(permittedRole, Operations.SelectFromAllTables)
		Return MyBase.Add(New SupplementFieldView(view, resultFields))
	End Function

#Region "Documentation"

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
	Public Sub Document(ByVal doc As HtmlDocumenter, ByVal table As Table)
		' Heading levels are raised and lowered in matching pairs: once around the whole section,
		' once around all view sections, and once inside each view. The documenter therefore ends
		' at the level it started.
		doc.IncreaseHeadingLevel()
		doc.Heading(String.Format(CultureInfo.InvariantCulture, "SupplementFieldViews ({0})", Me.Count))
		If Me.Count = 0 Then
			doc.Paragraph("(None)")
		Else
			doc.ListBegin()
			For Each view As SupplementFieldView In Me
				' The anchor "Table_<table>_SupplementFieldView_<procedure>" must match the
				' Bookmark written for the same view below, or the list link leads nowhere.
				doc.BookmarkLinkListEntry( _
					"Table_" & table.Name & "_SupplementFieldView_" & view.SelectView.Name, _
					doc.GetNamedObjectText(view.SelectView, False, False))
			Next view
			doc.ListEnd()

			doc.IncreaseHeadingLevel()

			For Each view As SupplementFieldView In Me
				doc.Bookmark("Table_" & table.Name & "_SupplementFieldView_" & view.SelectView.Name)
				doc.Heading(doc.GetNamedObjectText(view.SelectView, False, False))

				doc.IncreaseHeadingLevel()

				doc.Heading("Settings")
				doc.ListBegin()
				doc.SettingListEntry("PrimaryKeyFieldName", view.PrimaryKeyFieldName)
				doc.ListEntryBegin()
				doc.Text("SelectView = ")
				' Links to the procedure's entry under the anchor "Procedure_<name>" on the page
				' named after the table's parent, one directory up.
				doc.BookmarkExternalLink("../" & table.Parent.Name & ".html", view.SelectView.Name, "Procedure_" & view.SelectView.Name)
				doc.ListEntryEnd()
				doc.ListEnd()

				doc.Heading(String.Format(CultureInfo.InvariantCulture, "Result Field Overview ({0})", view.ResultFields.Count))
				' A one-element array limits the table's overview to this view's fields.
				table.DocumentSupplementFieldOverview(doc, New SupplementFieldView() {view})

				doc.Heading(String.Format(CultureInfo.InvariantCulture, "Result Field Details ({0})", view.ResultFields.Count))
				doc.TableBegin()

				doc.TableRowBegin()
				doc.TableCell("Name")
				doc.TableCell("Type")
				doc.TableCell("Settings")
				doc.TableCell("Persistable CHECK expression")
				doc.TableRowEnd()

				For Each resultField As Field In view.ResultFields
					doc.TableRowBegin()

					doc.TableCellBegin()
					' The per-field anchor extends the view anchor with "_Field_<field name>".
					doc.Bookmark("Table_" & table.Name & "_SupplementFieldView_" & view.SelectView.Name & "_Field_" & resultField.Name)
					doc.NamedObject(resultField, False, False)
					doc.TableCellEnd()

					doc.TableCell(resultField.GetType.Name)

					doc.TableCellBegin()
					resultField.DocumentSettings(doc)
					doc.TableCellEnd()

					' A fresh ConditionBuilder per field keeps each row's CHECK text separate. The
					' field writes its expression against its name in square brackets, so a field
					' named Amount is tested as [Amount].
					Dim conditionBuilder As New ConditionBuilder
					resultField.AddSqlServerCheckExpression(conditionBuilder, "[" & resultField.Name & "]")
					doc.TableCell(conditionBuilder.ToString)

					doc.TableRowEnd()
				Next resultField

				doc.TableEnd()

				doc.DecreaseHeadingLevel()
			Next view

			doc.DecreaseHeadingLevel()
		End If
		doc.DecreaseHeadingLevel()
	End Sub

#End Region

	''' <summary>
	''' Returns the first match in collection order, relying on the ResultFields indexer giving
	''' Nothing for an unknown name. If no view has the field, the result is Nothing; an empty or
	''' Nothing name throws.
	''' </summary>
	Public Function FindResultField(ByVal name As String) As Field
		If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException("name")

		For Each view As SupplementFieldView In Me
			Dim resultField As Field = view.ResultFields(name)
			If resultField IsNot Nothing Then Return resultField
		Next view
		Return Nothing
	End Function

	Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
		' Nothing to do.
	End Sub
End Class
