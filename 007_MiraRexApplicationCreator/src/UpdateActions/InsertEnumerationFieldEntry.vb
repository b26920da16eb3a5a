' An update action that inserts a new entry into an enumeration field in front of an existing one
' and renumbers stored values so rows keep their meaning. Every overload ends in the entry-based
' NewInternal, which queues sub-actions: lifting the default if it would shift, adding the entry,
' an UPDATE that bumps stored values, and putting the default back. The in-memory entry list is
' reordered while these sub-actions are built.
Imports MiraRex.Utilities.Collections.ListExtensions
Imports MiraRex.ApplicationCreator.FieldTypes
Imports System.Globalization
Imports MiraRex.ApplicationCreator.SqlServer

Namespace UpdateActions
	Public Class InsertEnumerationFieldEntry
		Inherits RecursiveUpdateActionBase

#Region "Constructors"
		Private Sub NewInternal(ByVal beforeEntry As EnumerationField.Entry, ByVal entry As EnumerationField.Entry)
			If beforeEntry Is Nothing Then Throw New ArgumentNullException("beforeEntry")
			If entry Is Nothing Then Throw New ArgumentNullException("entry")

			If beforeEntry.Parent Is Nothing Then Throw New ArgumentException("beforeEntry must belong to an EnumerationField.")
			If beforeEntry.Parent.Parent Is Nothing Then Throw New ArgumentException("beforeEntry must belong to a field belonging to a table.")

			If Not entry.Parent Is Nothing Then Throw New ArgumentException("The new entry must not yet belong to an EnumerationField.")

			Dim f As EnumerationField = beforeEntry.Parent
			' A default at or above the existing entry's value moves up with the rows.
			Dim d As EnumerationField.Entry = f.DefaultEntry
			' d is reset to Nothing when no default needs moving, so the final step runs only for
			' a default that was removed.
			If d IsNot Nothing AndAlso d.Value >= beforeEntry.Value Then SubActions.Add(New RemoveDefaultValue(f)) Else d = Nothing
			SubActions.Add(New AddEnumerationFieldEntry(f, entry))
			' beforeEntry.Value is formatted into the SQL before MoveBefore runs, so the statement
			' uses the old numbering. Example: with A=0, B=1, C=2, inserting before B turns stored
			' 1 into 2 and 2 into 3, and leaves 0 and NULL rows untouched.
			SubActions.Add(New DirectSql(f.Parent.Parent.Parent, String.Format("UPDATE {0} SET {1} = {1} + 1 WHERE {1} IS NOT NULL AND {1} >= {2};", SqlScriptCreator.GetNativeTableName(f.Parent), f.Name, beforeEntry.Value.ToString(CultureInfo.InvariantCulture))))
			f.Entries.MoveBefore(entry.Value, beforeEntry.Value)
			' d.Value is read only after MoveBefore, so the default is reintroduced with the value
			' the entry has after the move.
			If d IsNot Nothing Then SubActions.Add(New IntroduceDefaultValue(f, d.Value))
		End Sub
		Private Sub NewInternal(ByVal field As EnumerationField, ByVal beforeEntryName As String, ByVal entry As EnumerationField.Entry)
			If field Is Nothing Then Throw New ArgumentNullException("field")
			If field.Parent Is Nothing Then Throw New ArgumentException("field must belong to a table.")
			If String.IsNullOrEmpty(beforeEntryName) Then Throw New ArgumentNullException("beforeEntryName")
			If entry Is Nothing Then Throw New ArgumentNullException("entry")

			' An unknown name yields Nothing here, which is turned into an ArgumentException.
			Dim e As EnumerationField.Entry = field.Entries(beforeEntryName)
			If e Is Nothing Then Throw New ArgumentException("This field does not contain an entry with name beforeEntryName.")
			NewInternal(e, entry)
		End Sub
		Public Sub New(ByVal beforeEntry As EnumerationField.Entry, ByVal entry As EnumerationField.Entry)
			' The application is reached four Parent steps up from an entry, or three from a
			' field.
			MyBase.New(beforeEntry.Parent.Parent.Parent.Parent)

			NewInternal(beforeEntry, entry)
		End Sub
		Public Sub New(ByVal field As EnumerationField, ByVal beforeEntryName As String, ByVal entry As EnumerationField.Entry)
			MyBase.New(field.Parent.Parent.Parent)

			NewInternal(field, beforeEntryName, entry)
		End Sub
		Public Sub New(ByVal beforeEntry As EnumerationField.Entry, ByVal name As String)
			MyBase.New(beforeEntry.Parent.Parent.Parent.Parent)

			NewInternal(beforeEntry, New EnumerationField.Entry(name))
		End Sub
		Public Sub New(ByVal field As EnumerationField, ByVal beforeEntryName As String, ByVal name As String)
			MyBase.New(field.Parent.Parent.Parent)

			NewInternal(field, beforeEntryName, New EnumerationField.Entry(name))
		End Sub
		Public Sub New(ByVal beforeEntry As EnumerationField.Entry, ByVal name As String, ByVal friendlyName As String)
			MyBase.New(beforeEntry.Parent.Parent.Parent.Parent)

			NewInternal(beforeEntry, New EnumerationField.Entry(name, friendlyName))
		End Sub
		Public Sub New(ByVal field As EnumerationField, ByVal beforeEntryName As String, ByVal name As String, ByVal friendlyName As String)
			MyBase.New(field.Parent.Parent.Parent)

			NewInternal(field, beforeEntryName, New EnumerationField.Entry(name, friendlyName))
		End Sub
#End Region
	End Class
End Namespace
