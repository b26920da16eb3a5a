' Builds a link table that joins rows of two different tables from the same database definition.
' It holds one OneToMany reference field per table, each named and captioned after the table it
' references. A unique index on the pair keeps each combination at most once. The indexers map
' either referenced table to its own field or to the other one, so callers can move from one side
' to the other without knowing which table was passed first.
Namespace TableTypes
Public Class MembershipTable
	Inherits Table

	Public Sub New( _
					  ByVal name As String, _
					  ByVal table1 As Table, _
					  ByVal cascadeDeletes1 As Boolean, _
					  ByVal table2 As Table, _
					  ByVal cascadeDeletes2 As Boolean)

		MyBase.New(name)

		' The short constructor uses the Auto data exploration style for both sides.
		NewInternal( _
					  table1, cascadeDeletes1, FieldTypes.ReferenceField.DataExplorationStyle.Auto, _
					  table2, cascadeDeletes2, FieldTypes.ReferenceField.DataExplorationStyle.Auto)
	End Sub


	Public Sub New( _
					  ByVal name As String, _
					  ByVal table1 As Table, _
					  ByVal cascadeDeletes1 As Boolean, _
					  ByVal style1 As FieldTypes.ReferenceField.DataExplorationStyle, _
					  ByVal table2 As Table, _
					  ByVal cascadeDeletes2 As Boolean, _
					  ByVal style2 As FieldTypes.ReferenceField.DataExplorationStyle)

		MyBase.New(name)

		NewInternal( _
					  table1, cascadeDeletes1, style1, _
					  table2, cascadeDeletes2, style2)
	End Sub


	Private Sub NewInternal( _
					  ByVal table1 As Table, _
					  ByVal cascadeDeletes1 As Boolean, _
					  ByVal style1 As FieldTypes.ReferenceField.DataExplorationStyle, _
					  ByVal table2 As Table, _
					  ByVal cascadeDeletes2 As Boolean, _
					  ByVal style2 As FieldTypes.ReferenceField.DataExplorationStyle)

		If table1 Is Nothing Then Throw New ArgumentNullException("table1")
		If table2 Is Nothing Then Throw New ArgumentNullException("table2")
		' Two tables without a parent both have Nothing here and pass this check.
		If table1.Parent IsNot table2.Parent Then _
			Throw New ArgumentException("table1 und table2 müssen zur selben Datenbankdefinition gehören.")
		' Distinct tables are needed because both indexers tell the sides apart by comparing
		' against each field's MasterTable. With the same table twice, the first branch would
		' always win.
		If table1 Is table2 Then Throw New ArgumentException("table1 und table2 müssen verschieden sein.")

		ManyRowsExpected = True

		myReferenceField1 = New FieldTypes.ReferenceField( _
			table1.Name, False, _
			table1, _
			FieldTypes.ReferenceField.ReferenceType.OneToMany, _
			cascadeDeletes1, style1)
		myReferenceField1.FriendlyName = table1.FriendlyName
		Fields.Add(myReferenceField1)

		myReferenceField2 = New FieldTypes.ReferenceField( _
			table2.Name, False, _
			table2, _
			FieldTypes.ReferenceField.ReferenceType.OneToMany, _
			cascadeDeletes2, style2)
		myReferenceField2.FriendlyName = table2.FriendlyName
		Fields.Add(myReferenceField2)

		' Unique over both references, so a given pair of rows can be linked only once. The index
		' also describes rows.
		With Indexes.Add()
			.Fields.Add(myReferenceField1)
			.Fields.Add(myReferenceField2)
			.Unique = True
			.SetDefault()
			.SetRowDescribing()
		End With
	End Sub


	Public ReadOnly Property ReferenceField1() As FieldTypes.ReferenceField
		Get
			Return myReferenceField1
		End Get
	End Property

	Public ReadOnly Property ReferenceField2() As FieldTypes.ReferenceField
		Get
			Return myReferenceField2
		End Get
	End Property


	Default Public ReadOnly Property ReferenceField(ByVal table As Table) As FieldTypes.ReferenceField
		Get
			If table Is myReferenceField1.MasterTable Then
				Return myReferenceField1
			ElseIf table Is myReferenceField2.MasterTable Then
				Return myReferenceField2
			Else
				Throw New ArgumentException("table muss eine der beiden bei der Erzeugung der MembershipTable angegebenen Tabellen sein.")
			End If
		End Get
	End Property

	''' <summary>
	''' Example: for a table built with (A, B), passing A returns the field pointing to B, and
	''' passing B returns the field pointing to A. Any other table throws ArgumentException.
	''' </summary>
	Public ReadOnly Property ReferenceFieldOfOtherTable(ByVal table As Table) As FieldTypes.ReferenceField
		Get
			If table Is myReferenceField1.MasterTable Then
				Return myReferenceField2
			ElseIf table Is myReferenceField2.MasterTable Then
				Return myReferenceField1
			Else
				Throw New ArgumentException("table muss eine der beiden bei der Erzeugung der MembershipTable angegebenen Tabellen sein.")
			End If
		End Get
	End Property


	Private myReferenceField1 As FieldTypes.ReferenceField
	Private myReferenceField2 As FieldTypes.ReferenceField
End Class
End Namespace
