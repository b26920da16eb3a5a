' Holds one regression outcome as read-only values, set once by the constructor after it checks
' that count is not negative and r lies in range. Each result carries two versions of the line.
' The offset and slope in the transformed space are the ones the standard deviations refer to. The
' mapped-back offset and slope are the ones the derived calculators use to estimate values.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class CorrelationResult
        Private myCount As Integer

        Private myCorrelationCoefficientR As Double
        ''' <summary>
        ''' Coefficients of the fitted line in the transformed space, in which the derived class
        ''' made its model linear.
        ''' </summary>
        Private myOffsetLinear As Double
        Private mySlopeLinear As Double
        ''' <summary>
        ''' Coefficients after the derived class mapped them back; for the exponential and potential
        ''' models Offset is Exp(OffsetLinear), while for the other shown models both pairs are
        ''' equal.
        ''' </summary>
        Private myOffset As Double
        Private mySlope As Double
        ''' <summary>
        ''' Residual and coefficient deviations, all measured in the transformed space; NaN when the
        ''' fit saw fewer than three points.
        ''' </summary>
        Private myStandardDeviationYLinear As Double
        Private myStandardDeviationOffsetLinear As Double
        Private myStandardDeviationSlopeLinear As Double

        ''' <summary>
        ''' Mean of the untransformed y values; NaN for zero points.
        ''' </summary>
        Private myAverageY As Double
        Public Sub New(ByVal count As Integer, _
                       ByVal averageY As Double, _
                       ByVal correlationCoefficientR As Double, _
                       ByVal offsetLinear As Double, _
                       ByVal slopeLinear As Double, _
                       ByVal offsetOriginal As Double, _
                       ByVal slopeOriginal As Double, _
                       ByVal standardDeviationYLinear As Double, _
                       ByVal standardDeviationOffsetLinear As Double, _
                       ByVal standardDeviationSlopeLinear As Double)
            If count < 0 Then _
               Throw New ArgumentOutOfRangeException("count", "count must not be negative.")
            ' A NaN coefficient passes this check because both comparisons are false for NaN, so
            ' results from too few points can still be built.
            If (correlationCoefficientR < -1 OrElse correlationCoefficientR > 1) Then _
                Throw New ArgumentOutOfRangeException("correlationCoefficientR", "correlationCoefficientR must be between -1.0 and +1.0.")

            myCount = count
            myAverageY = averageY
            myCorrelationCoefficientR = correlationCoefficientR
            myOffsetLinear = offsetLinear
            mySlopeLinear = slopeLinear
            myOffset = offsetOriginal
            mySlope = slopeOriginal
            myStandardDeviationYLinear = standardDeviationYLinear
            myStandardDeviationOffsetLinear = standardDeviationOffsetLinear
            myStandardDeviationSlopeLinear = standardDeviationSlopeLinear
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return myCount
            End Get
        End Property

        Public ReadOnly Property AverageY() As Double
            Get
                Return myAverageY
            End Get
        End Property

        Public ReadOnly Property CorrelationCoefficientR() As Double
            Get
                Return myCorrelationCoefficientR
            End Get
        End Property

        Public ReadOnly Property OffsetLinear() As Double
            Get
                Return myOffsetLinear
            End Get
        End Property

        Public ReadOnly Property SlopeLinear() As Double
            Get
                Return mySlopeLinear
            End Get
        End Property

        Public ReadOnly Property Offset() As Double
            Get
                Return myOffset
            End Get
        End Property

        Public ReadOnly Property Slope() As Double
            Get
                Return mySlope
            End Get
        End Property

        Public ReadOnly Property StandardDeviationYLinear() As Double
            Get
                Return myStandardDeviationYLinear
            End Get
        End Property

        Public ReadOnly Property StandardDeviationOffsetLinear() As Double
            Get
                Return myStandardDeviationOffsetLinear
            End Get
        End Property

        Public ReadOnly Property StandardDeviationSlopeLinear() As Double
            Get
                Return myStandardDeviationSlopeLinear
            End Get
        End Property
    End Class
End Namespace
