' Builds a piecewise-linear interpolant through the stored points with MathNet's linear spline.
' Fit must succeed before y is called, since y uses the interpolant that Fit creates.
Imports MathNet.Numerics.Interpolation

Public Class LvPwl1Way
    Inherits LvCurveFit
    Private _im As IInterpolationMethod
    Protected _xv As List(Of Double)
    Private _yv As List(Of Double)
    Public Sub New(x() As Double, y() As Double, sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        _xv = New List(Of Double)
        _yv = New List(Of Double)
        For index As UInt16 = 0 To x.Length - 1
            _xv.Add(x(index))
            _yv.Add(y(index))
        Next
    End Sub

    Public Sub New(x As List(Of Double), y As List(Of Double), sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        ' The lists are kept by reference, so later changes to them, including those made by a
        ' subclass through _xv, show in the next Fit.
        _xv = x
        _yv = y
    End Sub


    Public Overrides Sub Fit()
        ' With fewer than four points the curve stays unfitted, and no error is raised.
        If _xv.Count < 4 Then
            _isFitted = False
            Exit Sub
        End If

        Try
            _im = Interpolation.CreateLinearSpline(_xv, _yv)
            _isFitted = True
        Catch ex As Exception
            MsgBox(ex.Message)
            _isFitted = False
        End Try
    End Sub

    Public Overrides ReadOnly Property FitMethod As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.Pwl
        End Get
    End Property

    Public Overrides Function RSquared() As Double
        ' The spline passes through every point, so the fit is reported as exact.
        Return 1.0
    End Function

    Public Overrides Function y(x As Double) As Double
        Return _im.Interpolate(x)
    End Function

End Class
