' Fits y = ax + bx³ by turning each point into (x², y/x), so the linear offset is a and the slope
' is b. A point with x = 0 yields a NaN or infinite y that spreads into every sum.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class CubicLinearCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = ax + bx³"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
            ' y must be divided by the original x before x is squared.
            y = y / x
            x = x * x
        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return (x * x * Me.Result.Slope + Me.Result.Offset) * x
        End Function

        ''' <summary>
        ''' No inverse is computed; this always returns NaN.
        ''' </summary>
        Public Overrides Function EstimateX(ByVal y As Double) As Double
            Return Double.NaN
        End Function

    End Class
End Namespace
