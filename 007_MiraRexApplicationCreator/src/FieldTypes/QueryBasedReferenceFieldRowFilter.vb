' Supplies the set of primary keys a reference field may point to by running a stored ad-hoc
' query. The constructor accepts only a query that has a root table and outputs exactly one
' GuidField. That is why GetAdequateReferencedPrimaryKeys can read column 0 of each row as a Guid.
Namespace FieldTypes
Public Class QueryBasedReferenceFieldRowFilter
	Implements IReferenceFieldRowFilter


	Public Sub New( _
					  ByVal query As AdHocAnalysis.QueryDefinition)

		If query Is Nothing Then Throw New ArgumentNullException("query")
		If query.Root Is Nothing Then _
			Throw New ArgumentException("The query must have a Root table.", "query")

		Dim outputFields As AdHocAnalysis.OutputFieldCollection = query.GetOutputFields()
		If (outputFields.Count <> 1) OrElse (Not TypeOf outputFields(0).Field Is GuidField) Then _
			Throw New ArgumentException("The query must output exactly one GuidField.", "query")

		myQuery = query
	End Sub


	Private myQuery As AdHocAnalysis.QueryDefinition


	Public Function GetAdequateReferencedPrimaryKeys( _
			  ByVal args As ReferenceFieldRowFilterArgs) _
			  As System.Collections.Generic.HashSet(Of System.Guid) Implements IReferenceFieldRowFilter.GetAdequateReferencedPrimaryKeys

		' Duplicate keys returned by the query collapse into one set entry, and a query with no
		' rows yields an empty set.
		Dim result As New System.Collections.Generic.HashSet(Of System.Guid)

		Using reader As IDataReader = myQuery.ExecuteReader(args.Transaction)
			With reader
				While .Read()
					result.Add(CType(.Item(0), System.Guid))
				End While
			End With
		End Using

		Return result
	End Function
End Class
End Namespace
