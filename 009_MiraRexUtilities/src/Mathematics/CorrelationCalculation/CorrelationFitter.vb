' Runs every registered calculator over the same data and returns the one whose correlation
' coefficient has the largest absolute value. The collection starts empty, so
' AddStandardCorrelationCalculators or manual Add calls must come before GetBestFitCorrelation,
' which otherwise returns Nothing. Fitting replaces each calculator's Result as a side effect.
Option Explicit On

Namespace Mathematics.CorrelationCalculation
    Public Class CorrelationFitter
        Private myCalculators As CorrelationCalculatorCollection

        Public Sub New()
            myCalculators = New CorrelationCalculatorCollection(False)
        End Sub

        Public ReadOnly Property Calculators() As CorrelationCalculatorCollection
            Get
                Return myCalculators
            End Get
        End Property

        ''' <summary>
        ''' Adds one instance of each of the ten shown models.
        ''' </summary>
        Public Sub AddStandardCorrelationCalculators()
            With myCalculators
                .Add(New LinearCorrelationCalculator())
                .Add(New ExponentialCorrelationCalculator())
                .Add(New LogarithmicCorrelationCalculator())
                .Add(New PotentialCorrelationCalculator())
                .Add(New SquareRootCorrelationCalculator())
                .Add(New QuadraticCorrelationCalculator())
                .Add(New QuadraticLinearCorrelationCalculator())
                .Add(New CubicCorrelationCalculator())
                .Add(New CubicLinearCorrelationCalculator())
                .Add(New CubicQuadraticCorrelationCalculator())
            End With
        End Sub

        Public Function GetBestFitCorrelation(ByVal data As IEnumerable(Of Coordinate)) As CorrelationCalculatorBase
            If (data Is Nothing) Then _
                Throw New ArgumentNullException("data")

            ' Each calculator enumerates the same data, so it must give the same points every
            ' time.
            For Each calculator As CorrelationCalculatorBase In myCalculators
                calculator.Calculate(data)
            Next
            ' Calculators with a NaN coefficient are skipped, and ranking by |r| lets r = -0.99
            ' beat r = 0.95. OrderByDescending is stable, so among equal |r| the earlier-added
            ' calculator wins; Nothing is returned when every coefficient is NaN.
            Return myCalculators.Where(Function(calculator) Not Double.IsNaN(calculator.Result.CorrelationCoefficientR)). _
                                 OrderByDescending(Function(calculator) _
                                                    Math.Abs(calculator.Result.CorrelationCoefficientR)). _
                                 FirstOrDefault()

        End Function
    End Class
End Namespace
