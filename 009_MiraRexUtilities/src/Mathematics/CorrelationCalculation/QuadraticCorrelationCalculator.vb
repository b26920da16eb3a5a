' Fits y = a + bx² by squaring x before the linear fit; the coefficients need no mapping back.
' Positive and negative x with the same magnitude therefore contribute the same point.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class QuadraticCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = a + bx²"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            x = x * x
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return x * x * Me.Result.Slope + Me.Result.Offset
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' Returns only the non-negative root, and NaN when (y - a)/b is negative.
            Return Math.Sqrt((y - Me.Result.Offset) / Me.Result.Slope)
        End Function

    End Class
End Namespace
