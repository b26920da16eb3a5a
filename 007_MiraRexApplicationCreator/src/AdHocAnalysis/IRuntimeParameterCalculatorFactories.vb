Namespace AdHocAnalysis

	''' <summary>
	''' Implements a <see cref="IRuntimeParameterCalculatorFactory">runtime parameter calculator</see> for Date fields.
	''' </summary>
	''' <remarks></remarks>
	Public Class DateRuntimeParameterCalculatorFactory
		Implements IRuntimeParameterCalculatorFactory


		''' <summary>
		''' Creates a new runtime parameter calculator factory.
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			' Nothing to add here
		End Sub


		''' <summary>
		''' Creates a new <see cref="RuntimeParameterCalculatorBase">runtime parameter calculator</see> that
		''' offers suggestions for the use of a certain input field.
		''' </summary>
		''' <param name="inputField">The input field for which suggestions are wanted.</param>
		''' <returns>
		''' The new runtime parameter calculator or Nothing (VB)/null (C#) if no suitable runtime parameter
		''' calculator is available.
		''' </returns>
		''' <remarks></remarks>
		Public Function CreateCalculator(ByVal inputField As InputField) As RuntimeParameterCalculatorBase Implements IRuntimeParameterCalculatorFactory.CreateCalculator

			If (inputField Is Nothing) Then _
			Throw New ArgumentNullException("inputField")

			' TypeOf also matches subclasses of DateTimeField. Each call creates a new calculator,
			' so settings are never shared between fields. Any other field type yields Nothing, so
			' the collection goes on to the next factory.
			If (TypeOf inputField.Field Is FieldTypes.DateTimeField) Then Return New DateRuntimeParameterCalculator

			Return Nothing
		End Function

	End Class

	''' <summary>
	''' Implements a <see cref="IRuntimeParameterCalculatorFactory">runtime parameter calculator</see> for Integer fields.
	''' </summary>
	''' <remarks></remarks>
	Public Class IntegerRuntimeParameterCalculatorFactory
		Implements IRuntimeParameterCalculatorFactory


		''' <summary>
		''' Creates a new runtime parameter calculator factory.
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			' Nothing to add here
		End Sub


		''' <summary>
		''' Creates a new <see cref="RuntimeParameterCalculatorBase">runtime parameter calculator</see> that
		''' offers suggestions for the use of a certain input field.
		''' </summary>
		''' <param name="inputField">The input field for which suggestions are wanted.</param>
		''' <returns>
		''' The new runtime parameter calculator or Nothing (VB)/null (C#) if no suitable runtime parameter
		''' calculator is available.
		''' </returns>
		''' <remarks></remarks>
		Public Function CreateCalculator(ByVal inputField As InputField) As RuntimeParameterCalculatorBase Implements IRuntimeParameterCalculatorFactory.CreateCalculator

			If (inputField Is Nothing) Then _
			Throw New ArgumentNullException("inputField")

			' Same rule as the date factory: IntegerField and its subclasses only, with a new
			' calculator per call.
			If (TypeOf inputField.Field Is FieldTypes.IntegerField) Then Return New IntegerRuntimeParameterCalculator

			Return Nothing
		End Function

	End Class

End Namespace
