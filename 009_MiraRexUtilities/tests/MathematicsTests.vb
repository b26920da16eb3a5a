Imports MiraRex.Utilities.Mathematics
Imports MiraRex.Utilities.Mathematics.CorrelationCalculation
Imports Xunit

Public Class MathematicsTests

  <Fact>
  Public Sub FitterFindsTheCurveThatFitsBest()
    Dim fitter As New CorrelationFitter()
    fitter.AddStandardCorrelationCalculators()
    ' The points y = 3·e^(0.5x) for x = 1 to 6 lie exactly on an exponential curve, so the
    ' exponential calculator should win with r = 1.
    Dim data = Enumerable.Range(1, 6).Select(Function(x) New Coordinate(x, 3 * Math.Exp(0.5 * x))).ToList()
    Dim best As CorrelationCalculatorBase = fitter.GetBestFitCorrelation(data)
    Assert.IsType(Of ExponentialCorrelationCalculator)(best)
    Assert.Equal(1.0, best.Result.CorrelationCoefficientR, 6)
    ' At x = 10 the curve gives 3·e^5, about 445.24, checked to three decimals.
    Assert.Equal(3 * Math.Exp(5.0), best.EstimateY(10), 3)
    Assert.Equal(6, best.Result.Count)
  End Sub

  <Fact>
  Public Sub StatisticsOfASeries()
    Dim statistics As New OneDimensionalStatisticsCalculator()
    ' The eight values sum to 40, giving mean 5. Their squared deviations sum to 32, so dividing
    ' by n = 8 gives 4 (standard deviation 2), and dividing by n − 1 = 7 gives 32/7.
    For Each value As Double In {2, 4, 4, 4, 5, 5, 7, 9}
      statistics.Accept(value)
    Next
    Assert.Equal(5.0, statistics.Average())
    Assert.Equal(2.0, statistics.StandardDeviationN(), 10)
    Assert.Equal(32.0 / 7, statistics.Variance(), 10)
    Assert.Equal(2.0, statistics.MinX)
    Assert.Equal(9.0, statistics.MaxX)
  End Sub

End Class
