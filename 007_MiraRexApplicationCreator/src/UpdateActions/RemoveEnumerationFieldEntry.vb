' An update action that deletes one entry of an enumeration field and rewrites stored values to
' match. Every overload ends in the entry-based NewInternal. It queues SQL that moves rows off the
' entry and closes the gap, then handles the default and narrows the field's value range. Finally
' it removes the entry from the in-memory list.
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SqlServer
Imports System.Globalization

Namespace UpdateActions
	Public Class RemoveEnumerationFieldEntry
		Inherits RecursiveUpdateActionBase

#Region "ShrinkEnumerationFieldRange"
		''' <summary>
		''' The upper bound Entries.Count - 2 is computed while the entry is still listed, so it
		''' equals the last index after removal; with four entries it allows 0 to 2.
		''' </summary>
		Private Class ShrinkEnumerationFieldRange
			Inherits ChangeFieldRangeBase(Of EnumerationField, Integer)

#Region "Constructors"
			Friend Sub New(ByVal field As EnumerationField)
				MyBase.New(field, 0, field.Entries.Count - 2)
			End Sub
#End Region
		End Class
#End Region
#Region "Constructors"
		Private Sub NewInternal(ByVal entry As EnumerationField.Entry, ByVal replacementEntry As EnumerationField.Entry)
			If entry Is Nothing Then Throw New ArgumentNullException("entry")
			If entry.Parent Is Nothing Then Throw New ArgumentException("entry must belong to a field.", "entry")
			If Not replacementEntry Is Nothing AndAlso Not replacementEntry.Parent Is entry.Parent Then Throw New ArgumentException("entry and replacementEntry must belong to the same field.")
			If replacementEntry Is entry Then Throw New ArgumentException("replacementEntry must not be the same as entry")

			' Without a replacement the affected rows become NULL, which only a nullable field can
			' hold.
			If replacementEntry Is Nothing AndAlso Not entry.Parent.IsNullable Then Throw New ArgumentException("replacementEntry can only be omitted if the field is nullable.")
			If entry.Parent.Entries.Count = 1 Then Throw New ArgumentException("Removing the only entry of an EnumerationField is not allowed.", "entry")

			Dim f As EnumerationField = entry.Parent
			Dim ot As Table = f.Parent
			Dim tn As String = SqlScriptCreator.GetNativeTableName(ot)

			Dim r As String
			If replacementEntry Is Nothing Then
				r = "NULL"
			Else
				r = replacementEntry.Value.ToString(CultureInfo.InvariantCulture)
			End If

			' The replacement's value is taken before the shift below. Example: entries 0 to 3,
			' removing 1 with replacement 3: rows holding 1 become 3, then every value above 1
			' drops by one, so those rows and the replacement's own rows end at 2.
			SubActions.Add(New DirectSql(Me.Application, String.Format("UPDATE {0} SET {1} = {2} WHERE {1} = {3};", tn, f.Name, r, entry.Value.ToString(CultureInfo.InvariantCulture))))
			' Removing the last entry leaves no higher values to shift.
			If entry.Value < f.Entries.Count - 1 Then
				SubActions.Add(New DirectSql(Me.Application, String.Format("UPDATE {0} SET {1} = {1} - 1 WHERE {1} > {2};", tn, f.Name, entry.Value)))
			End If
			' A default at or above the entry moves like the rows, the entry's own to the replacement.
			Dim d As EnumerationField.Entry = f.DefaultEntry
			If d IsNot Nothing AndAlso d.Value >= entry.Value Then SubActions.Add(New RemoveDefaultValue(f)) Else d = Nothing
			' When the default was the removed entry itself, it passes to the replacement, or is
			' dropped when there is none.
			If d Is entry Then d = replacementEntry
			SubActions.Add(New ShrinkEnumerationFieldRange(f))

			f.Entries.Remove(entry)
			' Read after Entries.Remove, d.Value reflects the numbering without the removed entry.
			If d IsNot Nothing Then SubActions.Add(New IntroduceDefaultValue(f, d.Value))
		End Sub
		Private Sub NewInternal(ByVal entry As EnumerationField.Entry, ByVal replacementEntryName As String)
			If String.IsNullOrEmpty(replacementEntryName) Then Throw New ArgumentNullException("replacementEntryName")

			If Not entry.Parent.Entries.Contains(replacementEntryName) Then Throw New ArgumentException("The replacementEntryName does not exist in the field.", "replacementEntryName")

			NewInternal(entry, entry.Parent.Entries(replacementEntryName))
		End Sub
		Public Sub New(ByVal entry As EnumerationField.Entry)
			MyBase.New(entry.Parent.Parent.Parent.Parent)

			NewInternal(entry, CType(Nothing, EnumerationField.Entry))
		End Sub
		Public Sub New(ByVal entry As EnumerationField.Entry, ByVal replacementEntry As EnumerationField.Entry)
			MyBase.New(entry.Parent.Parent.Parent.Parent)
			' This overload insists on a replacement; the single-argument overload is the one that
			' clears rows to NULL.
			If replacementEntry Is Nothing Then Throw New ArgumentNullException("replacementEntry")

			NewInternal(entry, replacementEntry)
		End Sub
		Public Sub New(ByVal entry As EnumerationField.Entry, ByVal replacementEntryName As String)
			MyBase.New(entry.Parent.Parent.Parent.Parent)

			NewInternal(entry, replacementEntryName)
		End Sub
		Public Sub New(ByVal field As EnumerationField, ByVal entryName As String)
			MyBase.New(field.Parent.Parent.Parent)

			NewInternal(field.Entries(entryName), CType(Nothing, EnumerationField.Entry))
		End Sub
		Public Sub New(ByVal field As EnumerationField, ByVal entryName As String, ByVal replacementEntryName As String)
			MyBase.New(field.Parent.Parent.Parent)

			NewInternal(field.Entries(entryName), replacementEntryName)
		End Sub
#End Region
	End Class
End Namespace
