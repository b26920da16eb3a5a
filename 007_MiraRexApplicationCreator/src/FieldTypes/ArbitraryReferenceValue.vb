' Holds a reference to one row of a named table, given as a table name and a Guid primary key. The
' constructor and the PrimaryKey setter both reject Guid.Empty. The parameterless constructor
' leaves the key empty, and TableName reads as an empty string until a name is assigned.
Namespace FieldTypes
<Serializable()> _
Public Class ArbitraryReferenceValue
	Public Sub New()
	End Sub

	Public Sub New( _
					  ByVal tableName As String, _
					  ByVal primaryKey As System.Guid)

		myTableName = New Identifier(tableName)

		If primaryKey.Equals(System.Guid.Empty) Then Throw New ArgumentNullException("primaryKey")
		myPrimaryKey = primaryKey
	End Sub


#Region "TableName"
	<NonSerialized()> _
	Private myTableName As Identifier


	Public Property TableName() As String
		Get
			If myTableName Is Nothing Then Return String.Empty
			Return myTableName.Name
		End Get
		Set(ByVal value As String)
			myTableName = New Identifier(value)
		End Set
	End Property
#End Region


#Region "PrimaryKey"
	<NonSerialized()> _
	Private myPrimaryKey As System.Guid


	Public Property PrimaryKey() As System.Guid
		Get
			Return myPrimaryKey
		End Get
		Set(ByVal value As System.Guid)
			If value.Equals(System.Guid.Empty) Then Throw New Utilities.PropertyNullException("PrimaryKey")
			myPrimaryKey = value
		End Set
	End Property
#End Region
End Class
End Namespace
