' Fits y = a + b·√x by replacing x with its square root; the coefficients need no mapping back.
' Negative x gives NaN, which spreads into every sum.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class SquareRootCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = a + b • √x"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            x = Math.Sqrt(x)
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return Math.Sqrt(x) * Me.Result.Slope + Me.Result.Offset
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' Example: a = 1, b = 2, y = 7 gives reversed = 3 and x = 9. Squaring makes the result
            ' non-negative for either sign of reversed.
            Dim reversed As Double = (y - Me.Result.Offset) / Me.Result.Slope
            Return reversed * reversed
        End Function

    End Class
End Namespace
