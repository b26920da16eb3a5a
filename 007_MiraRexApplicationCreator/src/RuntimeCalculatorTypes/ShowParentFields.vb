#Region "Usings"
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
#End Region

Namespace RuntimeCalculatorTypes
	''' <summary>
	''' Shows values of parent-tables at the child table.
	''' </summary>
	''' <remarks>
	''' If more than one <see cref="ReferenceField"/>s to the same <see cref="Table"/> are
	''' present, this implementation will join the parent table one time per reference.
	''' </remarks>
	Partial Public Class ShowParentFields
		Inherits QueryBasedRuntimeCalculatorBase

#Region "Fields"
		''' <summary>Contains the child table of the parent table.</summary>
		Private myTable As Table
		''' <summary>Contains the fields.</summary>
		Private myFields As Field()
		''' <summary>Contains the reference from the invoking table to its parent table.</summary>
		Private myParentReference As ReferenceField
#End Region

#Region "Constructors"

		''' <summary>
		''' Creates a new <see cref="ShowParentFields"/> to show values of the given
		''' <paramref name="table"/> on the child table.
		''' </summary>
		''' <param name="table">The <see cref="Table"/> to show on the child tables.</param>
		''' <param name="fields">The <see cref="Field"/> in the <paramref name="table"/> to show.</param>
		''' <remarks>
		''' For each <see cref="Field"/> in <paramref name="fields"/>, a <see cref="Field.Clone">clone</see>
		''' is created whose <see cref="Field.Name">Name</see> and
		''' <see cref="Field.FriendlyName">FriendlyName</see> are prefixed with those of its table.
		''' </remarks>
		''' <exception cref="ArgumentNullException">
		'''		<paramref name="table"/> is Nothing or <paramref name="fields"/> is Nothing or empty.
		''' </exception>
		''' <exception cref="ArgumentException">
		'''		<paramref name="fields"/> contains Nothing or a <see cref="SystemField"/>.
		''' </exception>
		Public Sub New(ByVal table As Table, ByVal ParamArray fields() As Field)
			MyBase.New()

			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			ElseIf fields Is Nothing OrElse fields.Length = 0 Then
				Throw New ArgumentNullException("fields")
			End If

			For Each currentField As Field In fields
				' Only non-null, non-system fields can be shown. The whole list is checked before
				' any state is set.
				If currentField Is Nothing OrElse currentField.IsSystemField Then
					Throw New ArgumentException("fields must not contain Nothing or SystemFields.")
				End If
			Next

			Me.myTable = table
			' The original fields are kept for building the query; OutputFields receives renamed
			' clones.
			Me.myFields = fields
			For Each currentField As Field In fields
				Dim outputField As Field = currentField.Clone(True)
				' For example, field "City" of table "Customer" becomes "CustomerCity", with the
				' friendly name "Customer: City".
				outputField.Name = currentField.Parent.Name & currentField.Name
				outputField.FriendlyName = currentField.Parent.FriendlyName & ": " & currentField.FriendlyName
				Me.OutputFields.Add(outputField)
			Next
		End Sub

		''' <summary>
		''' Creates a new <see cref="ShowParentFields"/> to show values of the <see cref="Table">parent table</see>
		''' of the given <paramref name="parentReference"/> on the child table.
		''' </summary>
		''' <param name="parentReference">The <see cref="ReferenceField"/> to the parent table.</param>
		''' <param name="fieldNames">The names of the <see cref="Field"/> in the parent table or its
		''' <see cref="SupplementFieldView"/>s to show.</param>
		''' <remarks>
		''' For each field name in <paramref name="fieldNames"/>, the corresponding field
		''' <see cref="Field.Clone">clone</see> is created. The name of the <paramref name="parentReference"/>
		''' is added to the <see cref="Field.Name"/> and <see cref="Field.FriendlyName">FriendlyName</see> 
		''' of the <see cref="Field"/> clone.
		''' </remarks>
		''' <exception cref="ArgumentNullException">
		'''		<paramref name="parentReference"/> is Nothing or <paramref name="fieldNames"/>
		'''		is Nothing or empty.
		''' </exception>
		''' <exception cref="ArgumentException">
		'''		<paramref name="parentReference"/> does not have a parent or
		'''		<paramref name="fieldNames"/> contains an empty element or
		'''		a fieldname is not found in the parent table or its SupplementFieldViews.
		''' </exception>
		Public Sub New(ByVal parentReference As ReferenceField, ByVal ParamArray fieldNames As String())
			MyBase.New()

			If parentReference Is Nothing Then
				Throw New ArgumentNullException("parentReference")
			ElseIf parentReference.Parent Is Nothing Then
				Throw New ArgumentException("parentReference must have a parent table.", "parentReference")
			ElseIf fieldNames Is Nothing OrElse fieldNames.Length = 0 Then
				Throw New ArgumentNullException("fieldNames")
			End If

			Me.myParentReference = parentReference
			' The query root is the table that holds the reference, so the primary key condition
			' matches the invoking row.
			Me.myTable = parentReference.Parent

			Dim searchedFields As New List(Of Field)
			For Each name As String In fieldNames
				If String.IsNullOrEmpty(name) Then
					Throw New ArgumentException("fieldNames must not contain empty elements.", "fieldNames")
				End If

				' Find original field
				Dim sourceField As Field = parentReference.MasterTable.Fields(name)
				If sourceField Is Nothing Then
					sourceField = parentReference.MasterTable.SupplementFieldViews.FindResultField(name)
				End If
				If sourceField Is Nothing Then
					Throw New ArgumentException(String.Format( _
																				"Field {0} does not belong to table {1} or its SupplementFieldViews.", _
																				name, _
																				parentReference.MasterTable.Name))
				End If
				' searchedFields keeps the source fields in fieldNames order, one for each clone
				' added to OutputFields.
				searchedFields.Add(sourceField)

				' Create new clone
				Dim outputField As Field = sourceField.Clone(sourceField.IsNullable Or parentReference.IsNullable)
				' Add reference name to name and friendly name
				outputField.Name = parentReference.Name & sourceField.Name
				outputField.FriendlyName = parentReference.FriendlyName & ": " & sourceField.FriendlyName
				Me.OutputFields.Add(outputField)
			Next

			Me.myFields = searchedFields.ToArray()
		End Sub

#End Region

#Region "Protected Methods"

		''' <summary>
		''' Creates the query to show the parent tables' values in the child table.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <returns>A <see cref="QueryDefinition"/> containing the parent fields.</returns>
		''' <remarks>
		''' Creates a <see cref="QueryDefinition"/> and adds an <see cref="EqualsCondition"/> to the 
		''' <see cref="Table.PrimaryKeyField">primary key field</see> of the table.
		''' </remarks>
		Protected Overrides Function CreateQuery(ByVal args As RuntimeCalculatorInvocationArgs) As QueryDefinition
			If args Is Nothing Then
				Throw New ArgumentNullException("args")
			End If

			Dim query As New QueryDefinition(Me.myTable, False)

			' Add condition to primary key field.
			query.Root.FieldInfos.Add(Me.myTable.PrimaryKeyField).Conditions.Add( _
				New EqualsCondition(args.InvokingPrimaryKey))

			For Each currentField As Field In Me.myFields
				' Fields without a Parent are reached through a node for the parent reference.
				If currentField.Parent Is Nothing Then
					' Field belongs to parent reference
					Dim parentNode As TableNodeBase = query.Root.Nodes.Item(Me.myParentReference)
					' The reference node is created once and reused, so all such fields share a
					' single join.
					If parentNode Is Nothing Then
						parentNode = query.Root.Nodes.Add(Me.myParentReference)
					End If
					With parentNode.EnsureFieldInfo(currentField)
						.DisplayValue = True
						.AliasName = Me.myParentReference.Name & currentField.Name
					End With
				Else
					' Field belongs to parent table
					With query.EnsureFieldInfo(currentField, True)
						.DisplayValue = True
						.AliasName = If(Me.myParentReference Is Nothing, currentField.Parent.Name, Me.myParentReference.Name) & currentField.Name
					End With
				End If
			Next

			Return query
		End Function

#End Region
	End Class
End Namespace
