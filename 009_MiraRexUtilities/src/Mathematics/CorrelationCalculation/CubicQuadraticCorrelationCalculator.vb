' Fits y = ax² + bx³ by dividing y by x², so the linear offset is a and the slope is b, with x
' unchanged. A point with x = 0 yields a NaN or infinite y that spreads into every sum.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class CubicQuadraticCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = ax² + bx³"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            y = y / (x * x)
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return (Me.Result.Slope * x + Me.Result.Offset) * x * x
        End Function

        ''' <summary>
        ''' No inverse is computed; this always returns NaN.
        ''' </summary>
        Public Overrides Function EstimateX(ByVal y As Double) As Double
            Return Double.NaN
        End Function
    End Class
End Namespace
