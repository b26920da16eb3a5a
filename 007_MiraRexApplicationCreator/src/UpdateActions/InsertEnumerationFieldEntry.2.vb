' Inserts a new entry before an existing one in an enumeration field by queueing sub-actions in a
' fixed order. First any affected default is removed. Next the entry is appended, which widens the
' value range. Then stored values at or above the anchor are shifted up by one. The entry is moved
' into place in the model, and the default is re-added. The range is widened before the shift, so
' the largest shifted value already fits.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports MiraRex.Utilities.Extensions
Imports System.Globalization
Namespace UpdateActions

	Public Class InsertEnumerationFieldEntry
		Inherits RecursiveUpdateActionBase

		''' <summary>
		''' The anchor must sit in a field that belongs to a table, and the new entry must not yet
		''' belong to any field.
		''' </summary>
		Private Sub NewInternal(ByVal beforeEntry As EnumerationField.Entry, ByVal entry As EnumerationField.Entry)

			If beforeEntry Is Nothing Then Throw New ArgumentNullException("beforeEntry")
			If entry Is Nothing Then Throw New ArgumentNullException("entry")
			If beforeEntry.Parent Is Nothing Then Throw New ArgumentException("beforeEntry must belong to an EnumerationField.")
			If beforeEntry.Parent.Parent Is Nothing Then Throw New ArgumentException("beforeEntry must belong to a field belonging to a table.")
			If entry.Parent IsNot Nothing Then Throw New ArgumentException("The new entry must not yet belong to an EnumerationField.")

			Dim field As EnumerationField = beforeEntry.Parent
			' A default at or above beforeEntry moves up with the rows.
			Dim defaultEntry As EnumerationField.Entry = field.DefaultEntry
			If defaultEntry IsNot Nothing AndAlso defaultEntry.Value >= beforeEntry.Value Then SubActions.Add(New RemoveDefaultValue(field)) Else defaultEntry = Nothing

			SubActions.Add(New AddEnumerationFieldEntry(field, entry))

			' Example: entries A=0, B=1, C=2, inserting X before B. The range is widened to 0..3
			' and X is appended. Rows holding 1 or 2 become 2 and 3, and the model then moves X
			' before B, so no existing row refers to X.
			Dim updateValuesStatement As New DirectSql(field.Parent.Parent.Parent, String.Format("UPDATE {0} SET {1} = {1} + 1 WHERE {1} IS NOT NULL AND {1} >= {2};", SqlScriptCreator.GetNativeTableName(field.Parent), field.Name, beforeEntry.Value.ToString(CultureInfo.InvariantCulture)))
			SubActions.Add(updateValuesStatement)

			field.Entries.MoveBefore(entry.Value, beforeEntry.Value)
			' The default is re-added for the same entry object after the move and the shift.
			If defaultEntry IsNot Nothing Then SubActions.Add(New IntroduceDefaultValue(field, defaultEntry.Value))
		End Sub

		''' <summary>
		''' Resolves the anchor by name within the given field, then continues with the entry-based
		''' overload.
		''' </summary>
		Private Sub NewInternal(ByVal field As EnumerationField, ByVal beforeEntryName As String, ByVal entry As EnumerationField.Entry)

			If field Is Nothing Then Throw New ArgumentNullException("field")
			If field.Parent Is Nothing Then Throw New ArgumentException("field must belong to a table.")
			If String.IsNullOrEmpty(beforeEntryName) Then Throw New ArgumentNullException("beforeEntryName")
			If entry Is Nothing Then Throw New ArgumentNullException("entry")

			Dim beforeEntry As EnumerationField.Entry = field.Entries(beforeEntryName)
			' A name not found in the field gives Nothing and is rejected here.
			If beforeEntry Is Nothing Then Throw New ArgumentException("This field does not contain an entry with name beforeEntryName.")

			NewInternal(beforeEntry, entry)
		End Sub

		''' <summary>
		''' The overloads differ in two ways: the anchor is either an entry or a field plus entry
		''' name, and the new entry is either given or built from a name and optional friendly name.
		''' </summary>
		Public Sub New(ByVal beforeEntry As EnumerationField.Entry, ByVal entry As EnumerationField.Entry)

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

	End Class

End Namespace
