Option Strict On
Option Explicit On

#Region "Usings"
Imports MiraRex.ApplicationCreator.AdHocAnalysis
Imports MiraRex.ApplicationCreator.FieldTypes
Imports MiraRex.ApplicationCreator.TableTypes
#End Region

Namespace RuntimeCalculatorTypes
	''' <summary>
	''' Base class for runtime calculators based on querying data on a background thread.
	''' </summary>
	Public MustInherit Class QueryBasedRuntimeCalculatorBase
		Inherits BackgroundRuntimeCalculatorBase(Of DataTable)

#Region "Constructors"

		''' <summary>
		''' Initializes a new <see cref ="QueryBasedRuntimeCalculatorBase"/>.
		''' </summary>
		''' <param name="outputFields">The fields that are displayed by this runtime calculator.</param>
		''' <exception cref="ArgumentException">
		'''		<paramref name="outputFields"/> contains nulls.
		''' </exception>
		Protected Sub New(ParamArray outputFields() As Field)
			' Not invoked on field value changes. The queried values refresh when the user
			' navigates to a row and after a save.
			MyBase.New(RuntimeCalculatorInvocations.OnNavigatingToRow Or _
								 RuntimeCalculatorInvocations.AfterSaveAfterTransaction)

			' Derived classes call this with no fields and add their output fields afterwards, so
			' an empty list is accepted here.
			If outputFields IsNot Nothing Then
				If outputFields.Contains(Nothing) Then
					Throw New ArgumentException("outputFields must not contain nulls.")
				End If
				Me.OutputFields.AddRange(outputFields)
			End If
		End Sub

#End Region

#Region "Protected Methods"

		''' <summary>
		''' Creates a the query that is used to calculate the result.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <returns>A <see cref="QueryDefinition"/>. The fields displayed by this runtime
		''' calculator must be contained in the <see cref="QueryDefinition.Root"/>
		''' and must be marked as <see cref="FieldInfo.VisibleByDefault">VisibleByDefault</see>
		''' </returns>
		Protected MustOverride Function CreateQuery(ByVal args As RuntimeCalculatorInvocationArgs) As QueryDefinition

		''' <summary>
		''' Does the actual query.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <returns>A <see cref="DataTable"/> or Nothing.</returns>
		''' <remarks>
		''' This method is invoked within a background thread. It must not access the
		''' user interface directly.
		''' </remarks>
		Protected Overrides Function GetResultOnBackgroundThread(ByVal args As RuntimeCalculatorInvocationArgs) As DataTable
			' Without a row there is nothing to query. Nothing makes ProcessResult clear the
			' outputs.
			If args.InvokingRow Is Nothing Then
				Return Nothing
			End If

			Try
				Dim query As QueryDefinition = Me.CreateQuery(args)
				Return query.LoadData(args.Transaction)
			Catch ex As RowNotInTableException
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Processes the first row of the result and copies the <see cref="Field.Value">values</see>
		''' to the <see cref="FieldValuePair.Value">values</see> of the <see cref="RuntimeCalculatedValues"/>.
		''' </summary>
		''' <remarks>
		'''	If <paramref name="result"/> is Nothing or contains no row, the 
		'''	<see cref="FieldValuePair.Value">RuntimeCalculatedValues' value</see> are set to Nothing.
		''' </remarks>
		Protected Overrides Sub ProcessResult(ByVal args As RuntimeCalculatorInvocationArgs, _
																												 ByVal result As DataTable)
			' Nothing and an empty table are handled the same way: all outputs are cleared.
			If result Is Nothing OrElse result.Rows.Count = 0 Then
				Me.ResetOutputFieldValues(args.Accessor)
				Return
			Else
				' The subclasses filter on a primary key, so at most one row is expected. Any
				' further rows are ignored.
				Dim row As DataRow = result.Rows(0)
				For Each outputField As Field In Me.OutputFields
					If args.Accessor.RuntimeCalculatedValues.Contains(outputField) Then
						' The column is looked up by the output field's Name, so the query must
						' return a column aliased to exactly that name. DBNull values are copied
						' as they are.
						args.Accessor.RuntimeCalculatedValues.Item(outputField).Value = row.Item(outputField.Name)
					End If
				Next
			End If
		End Sub

#End Region
	End Class

	''' <summary>
	''' Shows the result fields of the <see cref="SupplementFieldView"/>s of a table.
	''' </summary>
	Public Class ShowSupplementalFields
		Inherits QueryBasedRuntimeCalculatorBase

#Region "Fields"
		''' <summary>Contains the table whose supplemental fields are shown.</summary>
		Private myTable As Table
#End Region

#Region "Constructors"

		''' <summary>
		''' Creates a new <see cref="ShowSupplementalFields"/> that shows all result fields
		''' of all <see cref="SupplementFieldView"/>s of the given <paramref name="table"/>.
		''' </summary>
		''' <param name="table">The <see cref="Table"/> whose supplemental fields to show.</param>
		''' <exception cref="ArgumentNullException">
		'''		<paramref name="table"/> is Nothing.
		''' </exception>
		''' <exception cref="ArgumentException">
		'''		<paramref name="table"/> has no supplemental fields.
		''' </exception>
		Public Sub New(ByVal table As Table)
			MyBase.New()

			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			End If

			' The result fields of every supplemental view of the table become output fields.
			For Each view As SupplementFieldView In table.SupplementFieldViews
				Me.OutputFields.AddRange(view.ResultFields)
			Next
			' A table without supplemental views, or whose views have no result fields, cannot be
			' shown.
			If Me.OutputFields.Count = 0 Then
				Throw New ArgumentException("This table has no supplemental fields.", "table")
			End If

			Me.myTable = table
		End Sub

		''' <summary>
		''' Creates a new <see cref="ShowSupplementalFields"/> that shows the result fields of the
		''' given <paramref name="supplementView"/> whose names match one of the <paramref name="fieldNameFilters"/>.
		''' </summary>
		''' <param name="table">The <see cref="Table"/> whose supplemental fields to show.</param>
		''' <param name="supplementView">The <see cref="SupplementFieldView"/> of the <paramref name="table"/>.</param>
		''' <param name="fieldNameFilters">
		'''		Like patterns for the field names. If Nothing or empty, all result fields are shown.
		''' </param>
		''' <exception cref="ArgumentNullException">
		'''		<paramref name="table"/> or <paramref name="supplementView"/> is Nothing.
		''' </exception>
		''' <exception cref="ArgumentException">
		'''		<paramref name="supplementView"/> does not belong to the <paramref name="table"/>,
		'''		<paramref name="fieldNameFilters"/> contains Nothing or no field matches.
		''' </exception>
		Public Sub New(ByVal table As Table, ByVal supplementView As SupplementFieldView, ByVal ParamArray fieldNameFilters() As String)
			MyBase.New()

			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			End If
			If supplementView Is Nothing Then
				Throw New ArgumentNullException("supplementView")
			End If
			' The view must belong to this table, because CreateQuery queries myTable.
			If Not table.SupplementFieldViews.Contains(supplementView) Then
				Throw New ArgumentException("The supplementView must belong to the table.")
			End If

			Me.myTable = table

			' With no filters, every result field of the view is shown.
			If fieldNameFilters Is Nothing OrElse fieldNameFilters.Length = 0 Then
				Me.OutputFields.AddRange(supplementView.ResultFields)
			Else
				For Each resultField As Field In supplementView.ResultFields
					For Each filter As String In fieldNameFilters
						If filter Is Nothing Then
							Throw New ArgumentException("fieldNameFilters must not contain Nothing.")
						End If
						' Uses a VB Like pattern. For example, "Price*" matches "PriceNet", and
						' "Code?" matches "CodeA" but not "CodeAB".
						If resultField.Name Like filter Then
							Me.OutputFields.Add(resultField)
							' Stops at the first matching filter, so a field that matches several
							' filters is added only once.
							Exit For
						End If
					Next
				Next
				' Filters that match nothing leave the calculator without outputs, so construction
				' fails.
				If Me.OutputFields.Count = 0 Then
					Throw New ArgumentException("No field matches fieldNameFilters.", "fieldNameFilters")
				End If
			End If
		End Sub

		''' <summary>
		''' Creates a new <see cref="ShowSupplementalFields"/> that shows the result fields of all
		''' <see cref="SupplementFieldView"/>s of the given <paramref name="table"/> whose names match
		''' one of the <paramref name="fieldNameFilters"/>.
		''' </summary>
		''' <param name="table">The <see cref="Table"/> whose supplemental fields to show.</param>
		''' <param name="fieldNameFilters">
		'''		Like patterns for the field names. If Nothing or empty, all result fields are shown.
		''' </param>
		''' <exception cref="ArgumentNullException">
		'''		<paramref name="table"/> is Nothing.
		''' </exception>
		''' <exception cref="ArgumentException">
		'''		<paramref name="fieldNameFilters"/> contains Nothing or no field matches.
		''' </exception>
		Public Sub New(ByVal table As Table, ByVal ParamArray fieldNameFilters() As String)
			MyBase.New()

			If table Is Nothing Then
				Throw New ArgumentNullException("table")
			End If

			Me.myTable = table

			For Each view As SupplementFieldView In table.SupplementFieldViews
				' The same filters are applied to the result fields of each view in turn.
				If fieldNameFilters Is Nothing OrElse fieldNameFilters.Length = 0 Then
					Me.OutputFields.AddRange(view.ResultFields)
				Else
					For Each resultField As Field In view.ResultFields
						For Each filter As String In fieldNameFilters
							If filter Is Nothing Then
								Throw New ArgumentException("fieldNameFilters must not contain Nothing.")
							End If
							If resultField.Name Like filter Then
								Me.OutputFields.Add(resultField)
								Exit For
							End If
						Next
					Next
				End If
			Next
			' This is also thrown when the table has no supplemental fields at all, even if no
			' filters were given.
			If Me.OutputFields.Count = 0 Then
				Throw New ArgumentException("No field matches fieldNameFilters.", "fieldNameFilters")
			End If
		End Sub

#End Region

#Region "Protected Methods"

		''' <summary>
		''' Creates the query to show the supplemental fields of the invoking row.
		''' </summary>
		''' <param name="args">The arguments of the invocation.</param>
		''' <returns>A <see cref="QueryDefinition"/> containing the supplemental fields.</returns>
		Protected Overrides Function CreateQuery(ByVal args As RuntimeCalculatorInvocationArgs) As QueryDefinition
			Dim query As New QueryDefinition(Me.myTable, False)

			' The condition on the primary key restricts the query to the invoking row.
			With query.Root
				' Add condition to primary key field.
				.FieldInfos.Add(Me.myTable.PrimaryKeyField).Conditions.Add( _
					New EqualsCondition(args.InvokingPrimaryKey))

				For Each outputField As Field In Me.OutputFields
					With .FieldInfos.Add(outputField)
						.DisplayValue = True
						' The alias must equal the output field's Name, because ProcessResult
						' reads the column by that name.
						.AliasName = outputField.Name
					End With
				Next
			End With

			Return query
		End Function

#End Region
	End Class
End Namespace
