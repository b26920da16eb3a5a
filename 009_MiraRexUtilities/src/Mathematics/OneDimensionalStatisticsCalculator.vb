' Adds running sums of the values and of their squares to the min/max tracking, and derives the
' average, sample and population variance and standard deviation, and relative deviation from
' those sums. Each accepted value goes through the base class first, so the count and the sums
' stay in step for single values and for lists. Example: 1, 2, 3 give SumX 6 and SumX2 14.
Option Explicit On

Namespace Mathematics
    Public Class OneDimensionalStatisticsCalculator
        Inherits MinMaxCalculator(Of Double)

        ''' <summary>
        ''' The constructor calls this private method rather than the overridable Reset, so an
        ''' override in a further subclass does not run during construction.
        ''' </summary>
        Private Sub ResetInternal()
            MyBase.Reset()
            mySumX = 0
            mySumX2 = 0
        End Sub

        Public Sub New()
            Me.ResetInternal()
        End Sub

        Public Overrides Sub Reset()
            Me.ResetInternal()
        End Sub

        Public Overrides Sub Accept(ByVal value As Double)
            MyBase.Accept(value)
            mySumX += value
            mySumX2 += (value * value)
        End Sub

        Private mySumX As Double
        Private mySumX2 As Double

        Public ReadOnly Property SumX() As Double
            Get
                Return mySumX
            End Get
        End Property

        Public ReadOnly Property SumX2() As Double
            Get
                Return mySumX2
            End Get
        End Property

        Public Function Average() As Double
            If Me.Count = 0 Then _
                Throw New InvalidOperationException("The average can only be computed if Count > 0.")
            Return mySumX / Me.Count
        End Function

        Public Function Variance() As Double
            If Me.Count < 2 Then _
                Throw New InvalidOperationException("The standard deviation can only be computed if Count >= 2.")
            ' Computes (Σx² - (Σx)²/n)/(n - 1); for 1, 2, 3 this is (14 - 12)/2 = 1.
            Return (mySumX2 - mySumX / Me.Count * mySumX) / (Me.Count - 1)
        End Function

        Public Function VarianceN() As Double
            If Me.Count < 2 Then _
                Throw New InvalidOperationException("The standard deviation can only be computed if Count >= 2.")
            ' Same numerator divided by n, giving 2/3 for 1, 2, 3; it still requires at least two
            ' values.
            Return (mySumX2 - mySumX / Me.Count * mySumX) / (Me.Count)
        End Function

        Public Function StandardDeviation() As Double
            Return Math.Sqrt(Me.Variance())
        End Function

        Public Function StandardDeviationN() As Double
            Return Math.Sqrt(Me.VarianceN())
        End Function

        Public Function RelativeDeviation() As Double
            ' An average of zero makes this Infinity or NaN.
            Return Me.StandardDeviation() / Me.Average()
        End Function

        Public Function RelativeDeviationN() As Double
            Return Me.StandardDeviationN() / Me.Average()
        End Function
    End Class
End Namespace
