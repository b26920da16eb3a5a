' Fits a straight line by least squares to points that a derived class first maps into a space
' where its model is linear, then lets that class map the fitted offset and slope back to its own
' formula. Calculate does the work: for each point it calls OriginalToLinearValue and accumulates
' the sums of x, x², y, y² and xy. From those sums it derives the correlation coefficient, the
' line coefficients and their standard deviations, then calls LinearToOriginalCoefficients once.
' The outcome is kept in a single CorrelationResult that Result returns and that the derived
' EstimateY and EstimateX read, so Calculate must run before either estimate is used.
Option Explicit On

Imports MiraRex.Utilities.Collections

Namespace Mathematics.CorrelationCalculation
    Public MustInherit Class CorrelationCalculatorBase
        Implements IUniqueProperty(Of String)

        ''' <summary>
        ''' Nothing until the first Calculate; each Calculate replaces it with a new result.
        ''' </summary>
        Private myResult As CorrelationResult

        ''' <summary>
        ''' The String this calculator exposes through IUniqueProperty; every shown subclass returns
        ''' its formula text here.
        ''' </summary>
        Public MustOverride ReadOnly Property UniquePropertyValue() As String Implements IUniqueProperty(Of String).UniquePropertyValue

        ''' <summary>
        ''' Rewrites one point in place into the linear space; it runs once per point, before that
        ''' point's values are added to the sums.
        ''' </summary>
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1045:DoNotPassTypesByReference", MessageId:="1#")> _
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1045:DoNotPassTypesByReference", MessageId:="0#")> _
        Protected MustOverride Sub OriginalToLinearValue(ByRef x As Double, ByRef y As Double)
        ''' <summary>
        ''' Receives copies of the fitted linear offset and slope and rewrites them into the
        ''' coefficients of the derived formula; the linear values are also stored separately.
        ''' </summary>
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1045:DoNotPassTypesByReference", MessageId:="1#")> _
        <Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1045:DoNotPassTypesByReference", MessageId:="0#")> _
        Protected MustOverride Sub LinearToOriginalCoefficients(ByRef offset As Double, ByRef slope As Double)

        ''' <summary>
        ''' Derived versions read Result, so calling this before Calculate dereferences Nothing and
        ''' throws NullReferenceException.
        ''' </summary>
        Public MustOverride Function EstimateY(ByVal x As Double) As Double

        Public MustOverride Function EstimateX(ByVal y As Double) As Double

        ''' <summary>
        ''' The sequence is walked twice, once by the loop and once by Count, so it must yield the
        ''' same points both times. Example with no transform: (1,2),(2,4),(3,6) give sumX 6, sumX2
        ''' 14, sumY 12, sumY2 56 and sumXY 28, so numerator is 12, denominatorS is 6, denominatorR
        ''' is 144, r is 1, the slope is 2 and the offset is 0.
        ''' </summary>
        Public Sub Calculate(ByVal data As IEnumerable(Of Coordinate))
            If data Is Nothing Then _
               Throw New ArgumentNullException("data")

            Dim sumX As Double
            Dim sumX2 As Double
            Dim sumY As Double
            Dim sumY2 As Double
            Dim sumXY As Double
            Dim originalSumY As Double
            For Each origValue As Coordinate In data
                Dim x As Double = origValue.X
                Dim y As Double = origValue.Y
                ' Summed before the transform rewrites y, so AverageY stays in the caller's units.
                originalSumY += y
                OriginalToLinearValue(x, y)

                sumX += x
                sumX2 += (x * x)

                sumY += y
                sumY2 += (y * y)
                sumXY += (x * y)
            Next
            Dim count As Integer = data.Count
            Dim numerator As Double = count * sumXY - sumX * sumY
            Dim denominatorS As Double = count * sumX2 - sumX * sumX
            Dim denominatorR As Double = (count * sumY2 - sumY * sumY) * denominatorS
            ' Rounding can make this product slightly negative, and clamping it to zero keeps Sqrt
            ' from returning NaN for that reason. With no points every sum is zero, so r is 0/0,
            ' which is NaN; the clamp below leaves NaN untouched because comparisons with NaN are
            ' false.
            If (denominatorR < 0) Then denominatorR = 0
            Dim correlationCoefficientR As Double = numerator / Math.Sqrt(denominatorR)
            ' Keeps rounding overshoot inside the -1 to +1 range, which the CorrelationResult
            ' constructor enforces with an exception.
            If correlationCoefficientR < -1 Then
                correlationCoefficientR = -1
            ElseIf correlationCoefficientR > 1 Then
                correlationCoefficientR = 1
            End If

            Dim slopeLinear As Double = numerator / denominatorS
            Dim offsetLinear As Double = (sumX2 * sumY - sumX * sumXY) / denominatorS
            Dim slope As Double = slopeLinear
            Dim offset As Double = offsetLinear
            ' Only the copies offset and slope are rewritten; slopeLinear and offsetLinear still
            ' hold the transformed-space line for the deviations below and for the result.
            Call LinearToOriginalCoefficients(offset, slope)
            Dim averageY As Double
            If count > 0 Then
                averageY = originalSumY / count
            Else
                averageY = Double.NaN
            End If
            Dim standardDeviationY As Double
            Dim standardDeviationOffset As Double
            Dim standardDeviationSlope As Double
            ' The residual variance divides by count - 2, so two or fewer points give NaN
            ' deviations.
            If (count > 2) Then
                ' Expanded form of Σ(y - offsetLinear - slopeLinear·x)², computed from the running
                ' sums without a second pass over the data.
                denominatorR = ((slopeLinear * sumX - sumY) * offsetLinear - slopeLinear * sumXY) * 2 + _
                           slopeLinear * slopeLinear * sumX2 + sumY2 + count * offsetLinear * offsetLinear
                denominatorR /= (count - 2)
                If denominatorR < 0 Then denominatorR = 0
                standardDeviationY = Math.Sqrt(denominatorR)

                denominatorS = count * sumX2 - sumX * sumX
                ' Deviations of offset and slope in the linear space, scaled from the residual
                ' deviation by √(Σx²/denominatorS) and √(count/denominatorS).
                standardDeviationOffset = Math.Sqrt(sumX2 / denominatorS) * standardDeviationY
                standardDeviationSlope = Math.Sqrt(count / denominatorS) * standardDeviationY
            Else
                standardDeviationY = Double.NaN
                standardDeviationOffset = Double.NaN
                standardDeviationSlope = Double.NaN
            End If

            myResult = New CorrelationResult(count, averageY, correlationCoefficientR, offsetLinear, slopeLinear, offset, slope, standardDeviationY, standardDeviationOffset, standardDeviationSlope)
        End Sub

        ''' <summary>
        ''' Calling with no arguments passes an empty array, which produces a result with count 0
        ''' and NaN statistics; only an explicit Nothing throws.
        ''' </summary>
        Public Sub Calculate(ByVal ParamArray data() As Coordinate)
            If data Is Nothing Then _
                Throw New ArgumentNullException("data")
            Calculate(DirectCast(data, IEnumerable(Of Coordinate)))
        End Sub

        Public Sub Calculate(ByVal xValues As IEnumerable(Of Double), ByVal yValues As IEnumerable(Of Double))
            If (xValues Is Nothing) Then _
                Throw New ArgumentNullException("xValues")
            If (yValues Is Nothing) Then _
                Throw New ArgumentNullException("yValues")
            If Not xValues.Count = yValues.Count Then _
                Throw New ArgumentException("xValues and yValues must contain equal numbers of entries")

            ' Pairs the i-th x with the i-th y, relying on the equal-count check above.
            Dim data As New List(Of Coordinate)()
            For i As Integer = 0 To xValues.Count - 1
                data.Add(New Coordinate(xValues.ElementAtOrDefault(i), yValues.ElementAtOrDefault(i)))
            Next
            Calculate(data)
        End Sub

        Public ReadOnly Property Result() As CorrelationResult
            Get
                Return myResult
            End Get
        End Property

#Region "IUniqueProperty(Of String) Members"

        ''' <summary>
        ''' Raises UniquePropertyChanged with this calculator as the sender.
        ''' </summary>
        Protected Sub OnUniquePropertyChanged(ByVal e As EventArgs) _
            Implements IUniqueProperty(Of String).OnUniquePropertyChanged
            RaiseEvent UniquePropertyChanged(Me, e)
        End Sub

        Public Event UniquePropertyChanged As EventHandler _
            Implements IUniqueProperty(Of String).UniquePropertyChanged

        Protected Sub OnUniquePropertyChanging(ByVal e As UniquePropertyChangingEventArgs(Of String)) _
            Implements IUniqueProperty(Of String).OnUniquePropertyChanging
            RaiseEvent UniquePropertyChanging(Me, e)
        End Sub

        Public Event UniquePropertyChanging As EventHandler(Of UniquePropertyChangingEventArgs(Of String)) _
            Implements IUniqueProperty(Of String).UniquePropertyChanging

#End Region
    End Class
End Namespace
