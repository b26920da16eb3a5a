' Accumulates value·weight and the weights. WeightedAverage divides the first sum by the second
' and returns 0 when nothing was added. Example: (10, 1) and (20, 3) give WeightedSum 70 and
' WeightedAverage 70/4 = 17.5.
Option Explicit On

Namespace Mathematics
    Public Class WeightedSumCalculator
        Private myCount As Integer
        Private mySumOfWeightedValues As Double
        Private mySumOfWeights As Double

        Public Sub Add(ByVal value As Double, ByVal weight As Double)
            ' Requiring a positive weight keeps mySumOfWeights above zero once anything is added,
            ' so the average's division is never by zero.
            If (weight <= 0) Then _
                Throw New ArgumentOutOfRangeException("weight", "weight must be greater than 0.")

            myCount += 1
            mySumOfWeightedValues += (value * weight)
            mySumOfWeights += weight
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return myCount
            End Get
        End Property

        Public ReadOnly Property WeightedSum() As Double
            Get
                Return mySumOfWeightedValues
            End Get
        End Property

        Public ReadOnly Property WeightedAverage() As Double
            Get
                If myCount = 0 Then Return 0
                Return mySumOfWeightedValues / mySumOfWeights
            End Get
        End Property
    End Class
End Namespace
