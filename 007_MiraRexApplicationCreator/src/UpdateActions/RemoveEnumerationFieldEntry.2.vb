' Removes an entry from an enumeration field. Rows holding it get a replacement value or NULL, and
' stored values above it are shifted down by one. Any affected default is removed and re-added,
' the value range shrinks, and the entry leaves the model. The public constructors resolve the
' entry and optional replacement, then all of them run the same steps.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports System.Globalization

Namespace UpdateActions

	Public Class RemoveEnumerationFieldEntry
		Inherits RecursiveUpdateActionBase

		''' <summary>
		''' Built before the entry is removed, so Count - 2 is the highest value left afterwards.
		''' With 4 entries the range becomes 0..2.
		''' </summary>
		Private Class ShrinkEnumerationFieldRange
			Inherits ChangeFieldRangeBase(Of EnumerationField, Int32)

			Friend Sub New(ByVal field As EnumerationField)

				MyBase.New(field, 0, field.Entries.Count - 2)
			End Sub

		End Class

		Private Sub NewInternal(ByVal entry As EnumerationField.Entry, ByVal replacementEntry As EnumerationField.Entry)

			If entry Is Nothing Then Throw New ArgumentNullException("entry")
			If entry.Parent Is Nothing Then Throw New ArgumentException("entry must belong to a field.", "entry")
			If (replacementEntry IsNot Nothing) AndAlso (replacementEntry.Parent IsNot entry.Parent) Then Throw New ArgumentException("entry and replacementEntry must belong to the same field.")
			If replacementEntry Is entry Then Throw New ArgumentException("replacementEntry must not be the same as entry")
			' Without a replacement the rows are set to NULL, which only a nullable field can
			' hold.
			If (replacementEntry Is Nothing) AndAlso (Not entry.Parent.IsNullable) Then Throw New ArgumentException("replacementEntry can only be omitted if the field is nullable.")
			' An enumeration field must keep at least one entry.
			If entry.Parent.Entries.Count = 1 Then Throw New ArgumentException("Removing the only entry of an EnumerationField is not allowed.", "entry")

			Dim field As EnumerationField = entry.Parent
			Dim fieldTableTableName As String = SqlScriptCreator.GetNativeTableName(field.Parent)
			Dim replacementEntryValue As String = If(replacementEntry Is Nothing, "NULL", replacementEntry.Value.ToString(CultureInfo.InvariantCulture))
			' Example: entries A=0, B=1, C=2, D=3, removing B with replacement D. Rows holding 1
			' are set to 3, then values above 1 drop by one, so 2 becomes 1 and 3 becomes 2. That
			' is D's position once B is gone.
			SubActions.Add(New DirectSql(Application, String.Format("UPDATE {0} SET {1} = {2} WHERE {1} = {3};", fieldTableTableName, field.Name, replacementEntryValue, entry.Value.ToString(CultureInfo.InvariantCulture))))
			' When the last entry is removed, no row holds a larger value, so the shift is
			' skipped.
			If entry.Value < (field.Entries.Count - 1) Then
				SubActions.Add(New DirectSql(Application, String.Format("UPDATE {0} SET {1} = {1} - 1 WHERE {1} > {2};", fieldTableTableName, field.Name, entry.Value)))
			End If
			' A default at or above the entry moves like the rows, the entry's own to the replacement.
			Dim defaultEntry As EnumerationField.Entry = field.DefaultEntry
			If defaultEntry IsNot Nothing AndAlso defaultEntry.Value >= entry.Value Then SubActions.Add(New RemoveDefaultValue(field)) Else defaultEntry = Nothing
			' A Nothing replacement leaves the field without a default.
			If defaultEntry Is entry Then defaultEntry = replacementEntry
			' Queued before the model removal so that the range is computed from the count that
			' still includes the entry.
			SubActions.Add(New ShrinkEnumerationFieldRange(field))
			field.Entries.Remove(entry)
			If defaultEntry IsNot Nothing Then SubActions.Add(New IntroduceDefaultValue(field, defaultEntry.Value))
		End Sub

		Private Sub NewInternal(ByVal entry As EnumerationField.Entry, ByVal replacementEntryName As String)

			If String.IsNullOrEmpty(replacementEntryName) Then Throw New ArgumentNullException("replacementEntryName")
			' The replacement name is checked before lookup, so an unknown name raises an argument
			' error.
			If Not entry.Parent.Entries.Contains(replacementEntryName) Then Throw New ArgumentException("The replacementEntryName does not exist in the field.", "replacementEntryName")

			NewInternal(entry, entry.Parent.Entries(replacementEntryName))
		End Sub

		''' <summary>
		''' With no replacement, rows holding the entry become NULL, so the field must be nullable.
		''' </summary>
		Public Sub New(ByVal entry As EnumerationField.Entry)

			MyBase.New(entry.Parent.Parent.Parent.Parent)

			NewInternal(entry, DirectCast(Nothing, EnumerationField.Entry))
		End Sub

		Public Sub New(ByVal entry As EnumerationField.Entry, ByVal replacementEntry As EnumerationField.Entry)

			MyBase.New(entry.Parent.Parent.Parent.Parent)

			' This overload requires an explicit replacement. Omitting one is done through the
			' single-argument constructor.
			If replacementEntry Is Nothing Then Throw New ArgumentNullException("replacementEntry")
			NewInternal(entry, replacementEntry)
		End Sub

		Public Sub New(ByVal entry As EnumerationField.Entry, ByVal replacementEntryName As String)

			MyBase.New(entry.Parent.Parent.Parent.Parent)

			NewInternal(entry, replacementEntryName)
		End Sub

		Public Sub New(ByVal field As EnumerationField, ByVal entryName As String)

			MyBase.New(field.Parent.Parent.Parent)
			NewInternal(field.Entries(entryName), DirectCast(Nothing, EnumerationField.Entry))
		End Sub

		Public Sub New(ByVal field As EnumerationField, ByVal entryName As String, ByVal replacementEntryName As String)

			MyBase.New(field.Parent.Parent.Parent)
			NewInternal(field.Entries(entryName), replacementEntryName)
		End Sub

	End Class

End Namespace
