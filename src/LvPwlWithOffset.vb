Public Class LvPwlWithOffset
    Inherits LvPwl1Way
    ' For pwlOff to be meaningful, need an intercept factor that is common to all points on the curve. 
    ' We implement this by adding (or subtracting) the offset to all values of _x list  - and providing a "tare" method  
    Private _xIntercept As Double

    Public Sub New(x() As Double, y() As Double, sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
    End Sub


    Public Sub New(x As List(Of Double), y As List(Of Double), sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
    End Sub


    Public Overrides Sub Fit()
        MyBase.Fit()
    End Sub

    Public Sub Tare(xAtAtare As Double)
        ' Shifts all x so the first becomes xAtAtare, e.g. 2, 5, 9 tared at 3 gives 3, 6, 10.
        ' Repeat tares are measured from the current first x, so they don't add up.
        Dim gap As Double = xAtAtare - _xv(0)

        For index As UInt16 = 0 To _xv.Count - 1
            ' With the list constructor, this also shifts the caller's list.
            _xv(index) = _xv(index) + gap
        Next
        ' The spline was built from the old x values, so it must be rebuilt.
        MyBase.Fit()
  
    End Sub

    Public Overrides ReadOnly Property FitMethod As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.PwlOffset
        End Get
    End Property

End Class
