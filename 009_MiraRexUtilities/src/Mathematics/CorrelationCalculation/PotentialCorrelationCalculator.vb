' Fits y = a·x^b through ln y = ln a + b·ln x, so both coordinates must be positive; the fitted
' offset is ln a and is mapped back with Exp. Example: y = 2x³ gives OffsetLinear ln 2, Offset 2
' and Slope 3.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class PotentialCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = a • x^b"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            x = Math.Log(x)
            y = Math.Log(y)
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)
            offset = Math.Exp(offset)
        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return Math.Pow(x, Me.Result.Slope) * Me.Result.Offset
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' Inverts the model as x = (y/a)^(1/b); a zero slope gives an infinite exponent.
            Return Math.Pow(y / Me.Result.Offset, 1.0 / Me.Result.Slope)
        End Function

    End Class
End Namespace
