' Fits y = ax + bx² by dividing y by x, so the linear offset is a and the slope is b. A point with
' x = 0 yields a NaN or infinite y that spreads into every sum.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class QuadraticLinearCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = ax + bx²"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            y = y / x
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return (x * Me.Result.Slope + Me.Result.Offset) * x
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' Solves bx² + ax - y = 0 with the +√ root. Example: a = 1, b = 1, y = 2 gives √9 = 3,
            ' then (3 - 1)/2 = 1.
            Return ( _
                    Math.Sqrt(Me.Result.Offset * Me.Result.Offset + 4 * Me.Result.Slope * y) _
                    - Me.Result.Offset) / (2 * Me.Result.Slope)
        End Function

    End Class
End Namespace
