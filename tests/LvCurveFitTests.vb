''' <summary>
''' Tests of what the library does, on data whose answers are worked out by hand, then of the
''' mistakes it checks for.
''' </summary>
Public Class LvCurveFitTests

    ' Rises to 3, then falls back to 0; the peak, index 3, belongs to both sides.
    Private ReadOnly _twoWayX() As Double = {0, 1, 2, 3, 2, 1, 0}

    ''' <summary>
    ''' Fit is called and IsFitted is returned, so the tests can assert that bad input leaves a fit
    ''' unfitted without throwing.
    ''' </summary>
    Private Shared Function Fitted(fit As LvCurveFit) As Boolean
        fit.Fit()
        Return fit.IsFitted
    End Function

    <Fact>
    Public Sub LinearFitIsTheLeastSquaresLine()
        ' Means 1 and 1; Sxy = 1, Sxx = 2, so the slope is 0.5 and the intercept 0.5.
        Dim fit As New LvLinearFit({0, 1, 2}, {0, 2, 1}, 10)
        ' Coefficient 0 is the intercept and coefficient 1 the slope, so y(4) = 0.5 + 0.5 × 4 =
        ' 2.5.
        Assert.True(Fitted(fit))
        Assert.Equal(0.5, fit.Coeff(0), 9)
        Assert.Equal(0.5, fit.Coeff(1), 9)
        Assert.Equal(2.5, fit.y(4), 9)
    End Sub

    <Fact>
    Public Sub QuadraticFitFindsItsCoefficients()
        ' y = 1 + 2x + 3x^2
        Dim fit As New LvQuadraticFit({-1, 0, 1, 2}, {2, 1, 6, 17}, 10)
        Assert.True(Fitted(fit))
        Assert.Equal(1, fit.Coeff(0), 9)
        Assert.Equal(2, fit.Coeff(1), 9)
        Assert.Equal(3, fit.Coeff(2), 9)
        ' 1 + 2 × 3 + 3 × 9 = 34.
        Assert.Equal(34, fit.y(3), 9)
    End Sub

    <Fact>
    Public Sub CubicFitFindsItsCoefficients()
        ' y = 2x^3 + 1
        Dim fit As New LvCubicFitMathNet({-1, 0, 1, 2, 3}, {-1, 1, 3, 17, 55}, 10)
        Assert.True(Fitted(fit))
        Assert.Equal(1, fit.Coeff(0), 9)
        Assert.Equal(0, fit.Coeff(1), 9)
        Assert.Equal(2, fit.Coeff(3), 9)
        ' 2 × 64 + 1 = 129.
        Assert.Equal(129, fit.y(4), 9)
    End Sub

    <Fact>
    Public Sub PolyFitOrderNWorksBelowAndAboveOrderThree()
        ' y = x^5 - 2x on x = -3 to 4
        Dim x() As Double = {-3, -2, -1, 0, 1, 2, 3, 4}
        ' Eight points for six coefficients gives a least-squares system, which is exact here
        ' because the data lie on the polynomial. y(5) = 3125 − 10 = 3115.
        Dim fifth As New LvPolyFitOrderN(x, x.Select(Function(v) v ^ 5 - 2 * v).ToArray(), 10, 5)
        Assert.True(Fitted(fifth))
        Assert.Equal(5, fifth.Order)
        Assert.Equal(1, fifth.Coeff(5), 6)
        Assert.Equal(-2, fifth.Coeff(1), 6)
        Assert.Equal(3115, fifth.y(5), 6)

        ' y = 1 + 2x + 3x^2
        Dim second As New LvPolyFitOrderN({-1, 0, 1, 2}, {2, 1, 6, 17}, 10, 2)
        Assert.True(Fitted(second))
        Assert.Equal(3, second.Coeff(2), 9)
        Assert.Equal(34, second.y(3), 9)
    End Sub

    <Fact>
    Public Sub Pwl1WayDrawsStraightLinesBetweenPoints()
        Dim fit As New LvPwl1Way({0, 1, 2, 4}, {0, 10, 30, 50}, 100)
        Assert.True(Fitted(fit))
        ' 1.5 is midway between (1,10) and (2,30), giving 20. 3 is midway between (2,30) and
        ' (4,50), giving 40.
        Assert.Equal(20, fit.y(1.5), 9)
        Assert.Equal(40, fit.y(3), 9)
    End Sub

    <Fact>
    Public Sub PwlWithOffsetTareShiftsTheCurve()
        Dim fit As New LvPwlWithOffset({2, 5, 9, 11}, {0, 30, 50, 90}, 100)
        Assert.True(Fitted(fit))
        ' Before any tare, 8 lies three quarters of the way from 5 to 9, so 30 + 0.75 × 20 = 45.
        Assert.Equal(45, fit.y(8), 9)
        ' x becomes 3, 6, 10, 12; a second tare at 3 moves nothing.
        fit.Tare(3)
        fit.Tare(3)
        ' After the tare, 6 is a point itself, and 8 is halfway from 6 to 10, so 30 + 0.5 × 20 =
        ' 40.
        Assert.Equal(30, fit.y(6), 9)
        Assert.Equal(40, fit.y(8), 9)
    End Sub

    <Fact>
    Public Sub Pwl2WayInterpolatesEachSide()
        Dim fit As New LvPwl2Way({0, 2, 4, 6, 4, 2, 0}, {0, 20, 40, 60, 44, 24, 4}, 100)
        Assert.True(Fitted(fit))
        ' The rising side is y = 10x, giving 30. On the falling side, 3 lies halfway between
        ' (2,24) and (4,44), giving 34.
        Assert.Equal(30, fit.y(3, LvPwl2Way.Enum_CurveToUse.XGoingUp), 9)
        Assert.Equal(34, fit.y(3, LvPwl2Way.Enum_CurveToUse.XComingDown), 9)
    End Sub

    <Fact>
    Public Sub Cubic2WayFitsACubicToEachSide()
        ' Rising side y = x^3, falling side y = x^3 - x + 3.
        Dim fit As New LvCubic2WayFit(_twoWayX, {0, 1, 8, 27, 9, 3, 3}, 100)
        Assert.True(Fitted(fit))
        ' 1.5³ = 3.375 on the rising side; 3.375 − 1.5 + 3 = 4.875 on the falling side. Each side
        ' has four points counting the peak, just enough for a cubic.
        Assert.Equal(3.375, fit.y(1.5, LvCubic2WayFit.Enum_CurveToUse.XGoingUp), 9)
        Assert.Equal(4.875, fit.y(1.5, LvCubic2WayFit.Enum_CurveToUse.XComingDown), 9)
    End Sub

    <Fact>
    Public Sub CubicSpline1WayIsNatural()
        ' Second derivatives 0, -4, 4, 0; at a midpoint the spline is the mean of the ends less
        ' (M0 + M1) / 16.
        Dim fit As New LvCubicSpline1Way({0, 1, 2, 3}, {0, 1, 0, 1}, 10)
        Assert.True(Fitted(fit))
        Assert.Equal(1, fit.y(1), 9)
        ' At a knot the spline returns the data value. At 0.5 it is 0.5 − (0 − 4) / 16 = 0.75.
        Assert.Equal(0.75, fit.y(0.5), 9)
    End Sub

    <Fact>
    Public Sub CubicSpline2WayFitsASplineToEachSide()
        ' The falling side, in descending x, is 2 less the rising side.
        Dim fit As New LvCubicSpline2Way(_twoWayX, {0, 1, 0, 1, 2, 1, 2}, 10)
        Assert.True(Fitted(fit))
        ' The rising side is the same data as the one-way spline test, so it gives 0.75 at 0.5.
        ' The falling side gives 2 − 0.75 = 1.25. At the peak, the falling side gives its knot
        ' value of 1.
        Assert.Equal(0.75, fit.y(0.5, LvCubicSpline2Way.Enum_CurveToUse.XGoingUp), 9)
        Assert.Equal(1.25, fit.y(0.5, LvCubicSpline2Way.Enum_CurveToUse.XComingDown), 9)
        Assert.Equal(1, fit.y(3, LvCubicSpline2Way.Enum_CurveToUse.XComingDown), 9)
    End Sub

    <Fact>
    Public Sub LoadDirectionTurnsWhereTheMagnitudeOfXFirstDrops()
        ' The magnitudes 0, 1, 2, 3 fall back to 2, so this data is two-way. Magnitudes that grow
        ' through negative x, or that repeat as 5, 5, still count as one-way.
        Assert.False(New LvLinearFit(_twoWayX, _twoWayX, 10).IsOneWayLoad)
        Assert.True(New LvLinearFit({0, -1, -2, -3}, {0, 1, 2, 3}, 10).IsOneWayLoad)
        Assert.True(New LvLinearFit(New List(Of Double) From {0, 5, 5, 10}, New List(Of Double) From {0, 1, 2, 3}, 10).IsOneWayLoad)
    End Sub

    <Fact>
    Public Sub ErrorsArePercentagesOfCapacity()
        ' The best line through (0,0), (1,1), (0,2) is y = 1: residuals -1, 0 and 1.
        Dim fit As New LvLinearFit({0, 1, 0}, {0, 1, 2}, 10)
        Assert.True(Fitted(fit))
        ' The largest residual magnitude is 1, which is 10% of capacity 10. The other two
        ' percentages expect 2 units; the two x = 0 points have y values 0 and 2.
        Assert.Equal(10, fit.FullScaleErrorPercent, 9)
        Assert.Equal(20, fit.FullScaleErrorPercentWithTare, 9)
        Assert.Equal(20, fit.ZeroReturnErrorPercent, 9)

        Dim oneWay As New LvLinearFit({0, 1, 2}, {0, 2, 1}, 10)
        Assert.True(Fitted(oneWay))
        ' Data that never returns towards zero gets the fixed value -9999 instead of a percentage.
        Assert.Equal(-9999, oneWay.ZeroReturnErrorPercent)
    End Sub

    <Fact>
    Public Sub YTareIsTheFitAtTheTareX()
        Dim fit As New LvQuadraticFit({-1, 0, 1, 2}, {2, 1, 6, 17}, 10)
        Assert.True(Fitted(fit))
        fit.XTare = 3
        ' YTare follows the fit at the new XTare: 1 + 2 × 3 + 3 × 9 = 34.
        Assert.Equal(34, fit.YTare, 9)
    End Sub

    <Fact>
    Public Sub RSquaredIsExplainedOverTotalSumOfSquares()
        ' Fitted 0.5, 1, 1.5 about a mean of 1 explain 0.5 of a total of 2.
        Dim fit As New LvLinearFit({0, 1, 2}, {0, 2, 1}, 10)
        Assert.True(Fitted(fit))
        Assert.Equal(0.25, fit.RSquared(), 9)
        ' RSquared is asserted here without Fit being called first. A piecewise-linear curve
        ' passes through every point, so the value is exactly 1.
        Assert.Equal(1, New LvPwl1Way({0, 1, 2, 4}, {0, 10, 30, 50}, 100).RSquared())
    End Sub

    <Fact>
    Public Sub EachClassReportsItsFitType()
        ' FitMethod is checked straight after construction, before Fit, on the same two-way data
        ' for every class.
        Dim y() As Double = {0, 1, 2, 3, 2, 1, 0}
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.Linear, New LvLinearFit(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.Quadratic, New LvQuadraticFit(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.Cubic, New LvCubicFitMathNet(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.PolyFitOrderN, New LvPolyFitOrderN(_twoWayX, y, 1, 4).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.Pwl, New LvPwl1Way(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.PwlOffset, New LvPwlWithOffset(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.Pwl2Way, New LvPwl2Way(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.Cubic2Way, New LvCubic2WayFit(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.CubicSpline1Way, New LvCubicSpline1Way(_twoWayX, y, 1).FitMethod)
        Assert.Equal(LvCurveFit.Enum_FIT_TYPE.CubicSpline2Way, New LvCubicSpline2Way(_twoWayX, y, 1).FitMethod)
    End Sub

    <Fact>
    Public Sub TooFewPointsLeaveTheFitUnfitted()
        ' Each case gives one point count that is refused, either too few for the curve type or
        ' fewer than its order needs, and each must end unfitted rather than throw.
        Assert.False(Fitted(New LvLinearFit({1}, {1}, 10)))
        Assert.False(Fitted(New LvQuadraticFit({0, 1}, {0, 1}, 10)))
        Assert.False(Fitted(New LvCubicFitMathNet({0, 1, 2}, {0, 1, 4}, 10)))
        Assert.False(Fitted(New LvPolyFitOrderN({0, 1, 2, 3}, {0, 1, 4, 9}, 10, 4)))
        Assert.False(Fitted(New LvPwl1Way({0, 1, 2}, {0, 1, 2}, 10)))
        Assert.False(Fitted(New LvCubicSpline1Way({0, 1, 2}, {0, 1, 2}, 10)))
        ' Three points a side, the peak counted in both.
        Dim x() As Double = {0, 5, 10, 5, 0}
        Assert.False(Fitted(New LvPwl2Way(x, x, 10)))
        Assert.False(Fitted(New LvCubicSpline2Way(x, x, 10)))
        Assert.False(Fitted(New LvCubic2WayFit(x, x, 10)))
        ' One-way data has a falling side of one point.
        Assert.False(Fitted(New LvCubic2WayFit({0, 1, 2, 3, 4}, {0, 1, 2, 3, 4}, 10)))
    End Sub

    <Fact>
    Public Sub ASystemWithNoUniqueSolutionLeavesTheFitUnfitted()
        ' With every x equal, the intercept and slope cannot be separated. With only two distinct
        ' x, three quadratic coefficients cannot be separated. Both fits must come back unfitted.
        Assert.False(Fitted(New LvLinearFit({1, 1, 1}, {1, 2, 3}, 10)))
        Assert.False(Fitted(New LvPolyFitOrderN({1, 1, 2, 2, 2}, {1, 2, 3, 4, 5}, 10, 2)))
    End Sub

    <Fact>
    Public Sub UnequalLengthsAreRefused()
        ' A length mismatch is refused at construction, through both the array and the List
        ' constructors.
        Assert.Throws(Of ArgumentException)(Function() New LvLinearFit({0, 1}, {0}, 10))
        Assert.Throws(Of ArgumentException)(Function() New LvPwl1Way(New List(Of Double) From {0}, New List(Of Double), 10))
    End Sub

    <Fact>
    Public Sub TwoWayClassesRefuseOneWayData()
        Dim x() As Double = {0, 1, 2, 3, 4}
        ' Assert.Throws matches the exact type, so these constructors must throw a plain Exception
        ' with exactly this message.
        Assert.Equal("Loading is not 2 way", Assert.Throws(Of Exception)(Function() New LvPwl2Way(x, x, 10)).Message)
        Assert.Equal("Loading is not 2 way", Assert.Throws(Of Exception)(Function() New LvCubicSpline2Way(x.ToList(), x.ToList(), 10)).Message)
    End Sub

End Class
