' Fits y = a + bx with no transform at all, so both hooks leave their arguments unchanged and the
' linear and mapped-back coefficients are identical.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class LinearCorrelationCalculator
        Inherits CorrelationCalculatorBase

        Public Overrides ReadOnly Property UniquePropertyValue() As String
            Get
                Return "y = a + bx"
            End Get
        End Property

        Protected Overrides Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)

        End Sub

        Protected Overrides Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        End Sub

        Public Overrides Function EstimateY(ByVal x As Double) As Double
            Return Me.Result.Slope * x + Me.Result.Offset
        End Function

        Public Overrides Function EstimateX(ByVal y As Double) As Double
            ' A zero slope makes this division give Infinity or NaN.
            Return (y - Me.Result.Offset) / Me.Result.Slope
        End Function
    End Class
End Namespace
