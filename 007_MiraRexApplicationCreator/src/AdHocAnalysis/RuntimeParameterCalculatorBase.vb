Namespace AdHocAnalysis

  ''' <summary>
  ''' A function that generates the base value for <see cref="RuntimeParameterCalculatorBase">runtime parameter calculators</see>.
  ''' </summary>
  ''' <remarks></remarks>
  Public Delegate Function RuntimeParameterValueGenerator(Of T As Structure)() As T


End Namespace
