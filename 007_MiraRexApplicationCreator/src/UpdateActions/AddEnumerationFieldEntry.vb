' Appends a new entry to an enumeration field and widens the field's allowed integer range so that
' the stored values can reach the new entry. Each constructor passes a range from 0 to the current
' entry count to the range-changing base class, then adds the entry to the model.
Imports MiraRex.ApplicationCreator.FieldTypes

Namespace UpdateActions

	Public Class AddEnumerationFieldEntry
		Inherits ChangeFieldRangeBase(Of EnumerationField, Integer)

		<Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId:="0")> _
		Public Sub New(ByVal field As EnumerationField, ByVal entry As EnumerationField.Entry)

			' The upper bound is the entry count taken before the add. With 3 entries it becomes
			' 3, which is the position the appended entry takes.
			MyBase.New(field, 0, field.Entries.Count)
			If entry Is Nothing Then Throw New ArgumentNullException("entry")
			' An entry can belong to only one field, so an entry that already has a parent is
			' rejected before it is added.
			If entry.Parent IsNot Nothing Then Throw New ArgumentException("entry must not belong to an EnumerationField already.")
			field.Entries.Add(entry)
		End Sub

		<Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId:="0")> _
		Public Sub New(ByVal field As EnumerationField, ByVal entryName As String)

			MyBase.New(field, 0, field.Entries.Count)
			If String.IsNullOrEmpty(entryName) Then Throw New ArgumentNullException("entryName")
			field.Entries.Add(entryName)
		End Sub

		<Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId:="0")> _
		Public Sub New(ByVal field As EnumerationField, ByVal entryName As String, ByVal entryFriendlyName As String)

			MyBase.New(field, 0, field.Entries.Count)
			If String.IsNullOrEmpty(entryName) Then Throw New ArgumentNullException("entryName")
			If String.IsNullOrEmpty(entryFriendlyName) Then Throw New ArgumentNullException("entryFriendlyName")
			field.Entries.Add(entryName, entryFriendlyName)
		End Sub

	End Class

End Namespace
