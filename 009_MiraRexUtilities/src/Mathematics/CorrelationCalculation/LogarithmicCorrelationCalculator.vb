' Fits y = a + b·ln x by replacing x with ln x; the coefficients need no mapping back. Zero or
' negative x gives -Infinity or NaN, which spreads into every sum.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class LogarithmicCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = a + b • ln x"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            x = Math.Log(x)
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return Math.Log(x) * Me.Result.Slope + Me.Result.Offset
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' Inverts the model as x = e^((y - a)/b).
            Return Math.Exp((y - Me.Result.Offset) / Me.Result.Slope)
        End Function

    End Class
End Namespace
