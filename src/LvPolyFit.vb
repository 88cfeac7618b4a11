Public MustInherit Class LvPolyFit
    Inherits LvCurveFit
    Protected _k(0 To 3) As Double               'exactly enough to hold the caeffic for upto order 3 
    Protected _order As UInt16 = 0                      'order of 1,2.3 or order n case - assume 0 meanas not called 

    Public MustOverride Overrides Sub Fit()
    Public MustOverride Overrides ReadOnly Property FitMethod() As LvCurveFit.Enum_FIT_TYPE

    Public Sub New(x() As Double, y() As Double, sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
    End Sub
    Public Sub New(x As List(Of Double), y As List(Of Double), sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
    End Sub

    Public Overloads Function Coeff(index As UInt16) As Double
        Return _k(index)
    End Function

    Public Overrides Function y(x As Double) As Double
        Dim rtnValue As Double
        ' Orders 0 or above 3 match no case, so the result stays 0; LvPolyFitOrderN evaluates
        ' through its own y instead.
        Select Case _order
            Case 1 ' Linear
                rtnValue = _k(0) + _k(1) * x
            Case 2 ' Quadratic
                ' Horner form, e.g. _k = 1, 2, 3 at x = 2 gives 1 + 2 * (2 + 2 * 3) = 17.
                rtnValue = _k(0) + x * (_k(1) + x * _k(2))
            Case 3 ' Cubic
                rtnValue = _k(0) + x * (_k(1) + x * (_k(2) + x * _k(3)))
        End Select
        Return rtnValue
    End Function

    ' To be called only for poly_fits. This cannot handle nonlinear function adequately.
    Public Overrides Function RSquared() As Double
        Dim ySum As Double = 0
        Dim xSum As Double = 0
        Dim yBar As Double
        Dim xBar As Double
        Dim ySSum As Double = 0.0      ' sum ofs squares of y value
        Dim ySerr As Double = 0.0      ' sum of squares of difference between yhat from fit and the mean of y
        Dim yHatvalue As Double


        For index As UInt16 = LBound(_x) To UBound(_x)
            xSum = xSum + _x(index)
            ySum = ySum + _y(index)
        Next
        yBar = ySum / _x.Length
        xBar = xSum / _x.Length

        ' need  yhat at each of the x points 
        For index As UInt16 = LBound(_x) To UBound(_x)
            ySSum = ySSum + (_y(index) - yBar) ^ 2
            ' Calculate yHat - i.e. value given by the fit
            yHatvalue = Me.y(_x(index))
            ySerr = ySerr + (yHatvalue - yBar) ^ 2

        Next
        ' Explained over total sum of squares. If every y is equal, ySSum is 0 and Double division
        ' gives NaN or infinity, not an exception.
        Return ySerr / ySSum
    End Function

End Class
