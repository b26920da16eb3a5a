Namespace AdHocAnalysis

	''' <summary>
	''' A factory that creates <see cref="RuntimeParameterCalculatorBase">runtime parameter calculators</see>.
	''' </summary>
	''' <remarks></remarks>
	Public Interface IRuntimeParameterCalculatorFactory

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
		Function CreateCalculator(ByVal inputField As InputField) As RuntimeParameterCalculatorBase

	End Interface

End Namespace
