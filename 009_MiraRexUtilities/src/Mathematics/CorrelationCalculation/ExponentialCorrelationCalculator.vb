' Fits y = a·e^(bx) through ln y = ln a + bx, so the fitted offset is ln a and is mapped back with
' Exp. Zero or negative y gives -Infinity or NaN from Math.Log, which spreads into every sum.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class ExponentialCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = a • e^bx"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            y = Math.Log(y)
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)
            offset = Math.Exp(offset)
        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return Math.Exp(x * Me.Result.Slope) * Me.Result.Offset
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' Inverts the model as x = ln(y/a)/b, so y/a must be positive for a finite result.
            Return Math.Log(y / Me.Result.Offset) / Me.Result.Slope
        End Function

    End Class
End Namespace
