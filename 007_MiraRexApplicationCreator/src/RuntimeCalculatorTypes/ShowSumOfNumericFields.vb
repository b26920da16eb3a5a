Option Strict On
Option Explicit On

#Region "Usings"
#End Region

Namespace RuntimeCalculatorTypes
	''' <summary>
	''' This runtime calculator calculates the sum of several <see cref="NumericField">numeric fields</see>
	''' and shows this value in a fied of the same table.
	''' </summary>
	Public Class ShowSumOfNumericFields
		Inherits RuntimeCalculatorBase

#Region "Fields"
		''' <summary>The field that shows the sum.</summary>
		Private myOutputField As NumericField
		''' <summary>The fields that are used to calculate the sum.</summary>
		''' <remarks>
		''' This array must not be and must not contain Nothing.
		''' </remarks>
		Private myInputFields() As NumericField
#End Region

#Region "Constructors"

		''' <summary>
		''' Creates a new <see cref="ShowSumOfNumericFields"/>.
		''' </summary>
		''' <param name="outputField">The field that shows the sum.</param>
		''' <param name="inputFields">The fields that are used to calculate the sum.</param>
		''' <exception cref="ArgumentNullException">
		'''		<paramref name="outputField"/> is Nothing or <paramref name="inputFields"/>
		'''		is Nothing or empty.
		''' </exception>
		''' <exception cref="ArgumentException">
		'''		<paramref name="inputFields"/> does not contain only fields from the same table.
		''' </exception>
		Public Sub New(ByVal outputField As NumericField, ByVal ParamArray inputFields() As NumericField)
			' Runs when an input field changes and when the user moves to another row, so the sum
			' follows both edits and navigation.
			MyBase.New(RuntimeCalculatorInvocations.OnFieldValueChange Or RuntimeCalculatorInvocations.OnNavigatingToRow)

			If outputField Is Nothing Then
				Throw New ArgumentNullException("outputField")
			End If
			If inputFields Is Nothing OrElse inputFields.Length = 0 Then
				Throw New ArgumentNullException("inputFields")
			ElseIf (From f As NumericField In inputFields Where f Is Nothing OrElse f.Parent IsNot inputFields(0).Parent).FirstOrDefault() IsNot Nothing Then
				Throw New ArgumentException("inputFields must contain non-null elements from the same table.")
			End If

			Me.OutputFields.Add(outputField)
			' The output field is added before Lock is called, so it is the only output field this
			' calculator declares.
			Me.OutputFields.Lock()

			Me.myOutputField = outputField
			Me.myInputFields = inputFields
			' Only changes to these input fields trigger the OnFieldValueChange invocation.
			Me.InputFieldsForOnFieldValueChangeInvocation.UnionWith(myInputFields)
		End Sub

#End Region

#Region "Public Methods"

		Public Overrides Sub Invoke(ByVal args As RuntimeCalculatorInvocationArgs)
			' Without a row there is nothing to sum, so the output is cleared.
			If args.InvokingRow Is Nothing Then
				Me.ResetOutputFieldValues(args.Accessor)
			Else
				Try
					' The sum is written only if the accessor holds a calculated value for the
					' output field; otherwise nothing happens.
					If args.Accessor.RuntimeCalculatedValues.Contains(Me.myOutputField) Then
						Dim sum As Decimal
						' Calculate sum from input fields
						For Each inputField As NumericField In Me.myInputFields
							Dim fieldValue As Object = args.InvokingRow(inputField.Name)
							' DBNull inputs count as zero, so the result is never null. For
							' example, 3, DBNull and 4.5 give 7.5, and all-DBNull inputs give 0.
							If Not Convert.IsDBNull(fieldValue) Then
								sum += CDec(fieldValue)
							End If
						Next
						' Set sum
						args.Accessor.RuntimeCalculatedValues(Me.myOutputField).Value = sum
					End If
				Catch ex As RowNotInTableException
					' A row that no longer belongs to a table cannot be read, so the output is
					' cleared instead of showing an old sum.
					Me.ResetOutputFieldValues(args.Accessor)
				End Try
			End If
		End Sub

#End Region
	End Class
End Namespace
