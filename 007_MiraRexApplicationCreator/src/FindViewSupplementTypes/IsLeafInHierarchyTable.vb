Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.SearchCriteriaTypes

Namespace FindViewSupplementTypes

	''' -----------------------------------------------------------------------------
	''' <summary>
	'''   This supplemental criterion can determine whether or not a row is a leaf in
	'''   a tree that is based on a ReferenceField.
	''' </summary>
	''' -----------------------------------------------------------------------------
	Public Class IsLeafInHierarchyTable
		Inherits FindViewSupplementBase

		''' -----------------------------------------------------------------------------
		''' <summary>
		'''   Creates a new IsLeafInHierarchyTable instance.
		''' </summary>
		''' <param name="hierarchyParentField">
		'''   The ReferenceField that defines the hierarchy. CRITICAL: This field must
		'''   reference the table to which it belongs obviously.
		''' </param>
		''' <param name="defaultValue">
		'''   The DefaultValue.
		''' </param>
		''' <param name="trueFindsLeafs">
		'''   Is it true that when this short criterion is checked it returns only the
		'''   leafs (True) or the non-leafs (False) in the hierarchy?
		''' </param>
		''' -----------------------------------------------------------------------------
		Public Sub New(ByVal hierarchyParentField As ReferenceField, ByVal defaultValue As Boolean, ByVal trueFindsLeafs As Boolean, ByVal name As String, ByVal friendlyName As String)
			' The criterion's own search field is a BooleanField named like the criterion; its
			' FriendlyName is set on that field here and again on the criterion further down.
			MyBase.New(name, New BooleanField(name, defaultValue) With {.FriendlyName = friendlyName})
			If hierarchyParentField Is Nothing Then
				Throw New ArgumentNullException("hierarchyParentField")
			ElseIf hierarchyParentField.Parent Is Nothing Then
				Throw New ArgumentException("hierarchyParentField must belong to a table.", "hierarchyParentField")
			ElseIf hierarchyParentField.MasterTable IsNot hierarchyParentField.Parent Then
				Throw New ArgumentException("hierarchyParentField must refer its Parent table with his Master table.", "hierarchyParentField")
			ElseIf String.IsNullOrEmpty(friendlyName) Then
				Throw New ArgumentNullException("friendlyName")
			End If

			Me.FriendlyName = friendlyName '--- This is covered by the above instruction, but we suppress a warning.
			Me.myHierarchyParentField = hierarchyParentField
			Me.myTrueFindsLeafs = trueFindsLeafs
		End Sub

		Private ReadOnly myHierarchyParentField As ReferenceField
		Private ReadOnly myTrueFindsLeafs As Boolean

		Public Overrides Function CreateCriteria(ByVal enteredValue As Object, ByVal parameterName As String) As SearchCriteriaTypes.SupplementalSearchCriteria
			' SQL Server parameter names begin with @, and this name is handed on as the
			' statement's parameter.
			If String.IsNullOrEmpty(parameterName) Then
				Throw New ArgumentNullException("parameterName")
			ElseIf Not parameterName.StartsWith("@") Then
				Throw New ArgumentException("parameterName must start with an @ sign.", "parameterName")
			End If

			' Only a boxed Boolean True matches; Nothing, DBNull, False and the string "True" all
			' produce no condition.
			If True.Equals(enteredValue) Then
				Return New IsLeafInHierarchyTableCriteria(Me, myHierarchyParentField, myTrueFindsLeafs, parameterName)
			End If
			'--- If the value is NULL or False then there is no condition.
			Return Nothing
		End Function

		''' <summary>
		''' Built anew for each search in which the box is checked.
		''' </summary>
		Private Class IsLeafInHierarchyTableCriteria
			Inherits SupplementalSearchCriteria

			''' <summary>
			''' Inherits SupplementalSearchCriteria.New.
			''' </summary>
			''' <param name="sourceConvention">Inherits SupplementalSearchCriteria.New.</param>
			''' <param name="parameterName">Inherits SupplementalSearchCriteria.New.</param>
			Public Sub New(ByVal sourceConvention As FindViewSupplementBase, ByVal hierarchyParentField As ReferenceField, ByVal trueFindsLeafs As Boolean, ByVal parameterName As String)
				MyBase.New(sourceConvention, parameterName, New RowIsInQueryCriteria(hierarchyParentField.Parent, CreateStatementCreator(hierarchyParentField, trueFindsLeafs), parameterName), Nothing)
			End Sub

			Private Shared Function CreateStatementCreator(ByVal hierarchyParentField As ReferenceField, ByVal trueFindsLeafs As Boolean) As Func(Of SqlServer.SqlServerCriteriaStatementStyle, String)
				' Yields the find-view IDs of rows with no child row (trueFindsLeafs) or with at
				' least one child row. Columns are named through the find view's display fields,
				' not the table columns. Example with trueFindsLeafs: ... WHERE NOT EXISTS(SELECT
				' * FROM V AS T2 WHERE T2.Parent = T1.ID).
				Dim statementCreator As Func(Of SqlServer.SqlServerCriteriaStatementStyle, String) = Function(style)
																									 Return String.Format("SELECT {0} AS ID FROM {1} AS T1 WHERE {2}EXISTS(SELECT * FROM {1} AS T2 WHERE T2.{3} = T1.{0})", hierarchyParentField.Parent.FindView.FindDisplayField(hierarchyParentField.Parent.PrimaryKeyField).Name, SqlServer.SqlScriptCreator.GetFindViewName(hierarchyParentField.Parent.FindView), IIf(trueFindsLeafs, "NOT ", String.Empty), hierarchyParentField.Parent.FindView.FindDisplayField(hierarchyParentField).Name)
																								 End Function
				Return statementCreator
			End Function

		End Class

	End Class

End Namespace
