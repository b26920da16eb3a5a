Namespace AdHocAnalysis

  ''' <summary>
  ''' Base class for all <see cref="RuntimeParameterCalculatorBase">runtime parameter calculators</see> that use
  ''' a constant value instead of setting up an independent data.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class UnitTestableRuntimeParameterCalculatorBase(Of T As Structure)
    Inherits RuntimeParameterCalculatorBase

    ' Internals
    Private myConstantValueForUnitTest As T?
    ''' <summary>
    ''' Exactly one source is set. The generator constructor rejects Nothing, and the constant
    ''' constructor leaves the generator Nothing.
    ''' </summary>
    Private myGenerator As RuntimeParameterValueGenerator(Of T)

    ''' <summary>
    ''' <p>Creates a new unit testable runtime parameter calculator. When used in unit tests one
    ''' can supply a constant and independent value / value generating function. When used in the production
    ''' application the runtime parameter calculator automatically uses the default behaviour of generating
    ''' values.</p>
    ''' </summary>
    ''' <param name="generator">The value generator used to return an independent value upon calling.</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal generator As RuntimeParameterValueGenerator(Of T))
      MyBase.New()

      If (generator Is Nothing) Then _
        Throw New ArgumentNullException("generator")

      myGenerator = generator

    End Sub

    ''' <summary>
    ''' <p>Creates a new unit testable runtime parameter calculator.</p>
    ''' </summary>
    ''' <param name="constantValueForUnitTest">The constant value for the calculator's base value if
    ''' it's used in unit tests.</param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal constantValueForUnitTest As T)
      MyBase.New()
      myConstantValueForUnitTest = constantValueForUnitTest

    End Sub

    ''' <summary>
    ''' Retrieves the value that gets calculated.
    ''' </summary>
    ''' <returns>A constant value if provided for unit testing or the regular base value.</returns>
    ''' <remarks></remarks>
    Protected Function GetInitialValue() As T

      ' The constant wins when present. Otherwise the generator is called anew each time and its
      ' result is never cached.
      If (myConstantValueForUnitTest.HasValue) Then
        Return myConstantValueForUnitTest.Value
      Else
        Return myGenerator()
      End If

    End Function


  End Class


End Namespace
