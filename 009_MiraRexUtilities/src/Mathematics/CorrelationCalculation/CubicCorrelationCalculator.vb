' Fits y = a + b·x³ by cubing x before the linear fit. The coefficients need no mapping back, so
' Offset and Slope equal the linear ones.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class CubicCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = a + bx³"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            x = x * x * x
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return Me.Result.Slope * x * x * x + Me.Result.Offset
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' Example: y = a + 8b gives 2. Math.Pow with exponent 1/3 returns NaN whenever (y -
            ' a)/b is negative.
            Return Math.Pow((y - Me.Result.Offset) / Me.Result.Slope, 1.0 / 3.0)
        End Function

    End Class
End Namespace
