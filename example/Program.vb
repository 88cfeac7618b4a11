''' <summary>
''' Fits every curve type of the library to x,y pairs read from a file and prints what each gives.
''' Usage: LvCurveFitExample pairs.txt capacity [order for LvPolyFitOrderN, 4 if left out]
''' </summary>
Module Program

    ''' <summary>
    ''' Main does not catch a missing file, a line without a comma (pair(1) is out of range) or an
    ''' unparsable number, so any of these ends the program before any fit is run.
    ''' </summary>
    Sub Main(args As String())
        Dim xs As New List(Of Double), ys As New List(Of Double)
        For Each line As String In IO.File.ReadAllLines(args(0))
            ' Blank or whitespace-only lines, such as a trailing newline, are skipped before
            ' splitting so they never reach Double.Parse.
            If line.Trim() = "" Then Continue For
            Dim pair() As String = line.Split(","c)
            ' Only the first two comma-separated fields are read. The invariant culture makes
            ' "1.5" parse the same on every machine locale.
            xs.Add(Double.Parse(pair(0), CultureInfo.InvariantCulture))
            ys.Add(Double.Parse(pair(1), CultureInfo.InvariantCulture))
        Next
        Dim x() As Double = xs.ToArray(), y() As Double = ys.ToArray()
        Dim capacity As Double = Double.Parse(args(1), CultureInfo.InvariantCulture)
        ' The order applies only to LvPolyFitOrderN; 4US is a UInt16 literal that matches the
        ' parsed type.
        Dim order As UInt16 = If(args.Length > 2, UInt16.Parse(args(2)), 4US)

        ' Each fit is built inside a lambda so that Run's Try also covers the constructor. A
        ' constructor that throws, such as a two-way class given one-way data, is then reported,
        ' and the remaining fits still run.
        Run(x, Function() New LvLinearFit(x, y, capacity))
        Run(x, Function() New LvQuadraticFit(x, y, capacity))
        Run(x, Function() New LvCubicFitMathNet(x, y, capacity))
        Run(x, Function() New LvPolyFitOrderN(x, y, capacity, order))
        Run(x, Function() New LvPwl1Way(x, y, capacity))
        Run(x, Function() New LvPwlWithOffset(x, y, capacity))
        Run(x, Function() New LvCubicSpline1Way(x, y, capacity))
        Run(x, Function() New LvPwl2Way(x, y, capacity))
        Run(x, Function() New LvCubic2WayFit(x, y, capacity))
        Run(x, Function() New LvCubicSpline2Way(x, y, capacity))
    End Sub

    ''' <summary>
    ''' Run builds the fit, fits it and prints its status. If the fit is unfitted, nothing more is
    ''' printed for it. Otherwise each input x is evaluated, and for one-way fits the error
    ''' statistics follow.
    ''' </summary>
    Private Sub Run(x() As Double, construct As Func(Of LvCurveFit))
        Try
            Dim fit As LvCurveFit = construct()
            fit.Fit()
            Console.WriteLine("{0}: IsFitted {1}", fit.FitMethod, fit.IsFitted)
            If Not fit.IsFitted Then Return

            For Each xi As Double In x
                ' The three two-way types have a y overload that takes a side, so both the
                ' rising-side and falling-side values are printed for each x.
                If TypeOf fit Is LvPwl2Way Then
                    Dim twoWay As LvPwl2Way = DirectCast(fit, LvPwl2Way)
                    PrintSides(xi, twoWay.y(xi, LvPwl2Way.Enum_CurveToUse.XGoingUp), twoWay.y(xi, LvPwl2Way.Enum_CurveToUse.XComingDown))
                ElseIf TypeOf fit Is LvCubic2WayFit Then
                    Dim twoWay As LvCubic2WayFit = DirectCast(fit, LvCubic2WayFit)
                    PrintSides(xi, twoWay.y(xi, LvCubic2WayFit.Enum_CurveToUse.XGoingUp), twoWay.y(xi, LvCubic2WayFit.Enum_CurveToUse.XComingDown))
                ElseIf TypeOf fit Is LvCubicSpline2Way Then
                    Dim twoWay As LvCubicSpline2Way = DirectCast(fit, LvCubicSpline2Way)
                    PrintSides(xi, twoWay.y(xi, LvCubicSpline2Way.Enum_CurveToUse.XGoingUp), twoWay.y(xi, LvCubicSpline2Way.Enum_CurveToUse.XComingDown))
                Else
                    Console.WriteLine("  y({0}) = {1}", xi, fit.y(xi))
                End If
            Next

            ' The three two-way types stop here; only one-way fits print RSquared and the error
            ' percentages.
            If TypeOf fit Is LvPwl2Way OrElse TypeOf fit Is LvCubic2WayFit OrElse TypeOf fit Is LvCubicSpline2Way Then Return
            Console.WriteLine("  RSquared {0}, FullScaleErrorPercent {1}, ZeroReturnErrorPercent {2}",
                              fit.RSquared(), fit.FullScaleErrorPercent, fit.ZeroReturnErrorPercent)
        Catch ex As Exception
            ' Only the message is printed. Returning normally lets Main go on to the next fit.
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub PrintSides(x As Double, goingUp As Double, comingDown As Double)
        Console.WriteLine("  y({0}) = {1} going up, {2} coming down", x, goingUp, comingDown)
    End Sub

End Module
