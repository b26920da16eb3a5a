' Holds the action types available to tables, keyed by string. GetAllowedActions filters them for
' one invocation context. Document writes an HTML section with a linked list of actions, followed
' by a section for each action.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Globalization

Imports MiraRex.Utilities.Collections

''' <summary>
''' Represents the collection of <see cref="TableActionBase">TableActionBases</see>
''' that are available for use (for <see cref="Table">Tables</see>).
''' </summary>
''' <seealso cref="TableActionBase"></seealso>
''' <seealso cref="Table.TableActionTypes"></seealso>
Public Class TableActionBaseCollection
	Inherits UniquePropertyItemsCollection(Of String, TableActionBase)
	Implements IDocumentAsProperty

#Region "Construction/destruction"

	Public Sub New(ByVal checkChanges As Boolean)
		MyBase.new(checkChanges)
	End Sub

#End Region

	''' <summary>
	''' Keeps collection order. MayOffer decides whether an action is listed at all. CanOffer, which
	''' may build text or read global restrictions, is skipped when includeDisabled is True because
	''' OrElse short-circuits, so actions that are permitted but disabled are still returned.
	''' </summary>
	Public Function GetAllowedActions(ByVal args As TableActionArgs, ByVal includeDisabled As Boolean) As TableActionBase()
		If args Is Nothing Then Throw New ArgumentNullException("args")

		Dim result As New List(Of TableActionBase)

		For Each action As TableActionBase In Me
			If action.MayOffer(args) AndAlso _
					(includeDisabled OrElse action.CanOffer(args)) Then result.Add(action)
		Next action

		Return result.ToArray()
	End Function

#Region "Documentation"

	<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")> _
	Public Sub Document(ByVal doc As HtmlDocumenter, ByVal table As Table)
		doc.IncreaseHeadingLevel()
		doc.Heading(String.Format(CultureInfo.InvariantCulture, "TableActions ({0})", Me.Count))
		If Me.Count = 0 Then
			doc.Paragraph("(None)")
		Else
			doc.ListBegin()
			For Each action As TableActionBase In Me
				' The link points to "<table>.html" with the anchor
				' "Table_<table>_TableAction_<name>", which is written by the Bookmark in the loop
				' below.
				doc.BookmarkExternalLinkListEntry( _
					table.Name & ".html", doc.GetNamedObjectText(action, False, True), _
					"Table_" & table.Name & "_TableAction_" & action.Name)
			Next action
			doc.ListEnd()

			doc.IncreaseHeadingLevel()

			For Each action As TableActionBase In Me
				doc.Bookmark("Table_" & table.Name & "_TableAction_" & action.Name)
				doc.Heading(doc.GetNamedObjectText(action, False, False))

				doc.ParagraphIfNotEmpty(action.Description)

				doc.ListBegin()
				' Writes the action's public properties as entries of the surrounding list.
				doc.DocumentPublicProperties(action)
				doc.ListEnd()
			Next action

			doc.DecreaseHeadingLevel()
		End If
		doc.DecreaseHeadingLevel()
	End Sub

#End Region

	Public Sub DocumentAsProperty(ByVal propertyName As String, ByVal doc As HtmlDocumenter) Implements IDocumentAsProperty.DocumentAsProperty
		' Nothing to do.
	End Sub
End Class
