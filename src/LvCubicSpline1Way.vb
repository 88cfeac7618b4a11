Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports System
Imports MathNet
Imports MathNet.Numerics
Imports MathNet.Numerics.Interpolation

''' <summary>
''' Natural cubic spline through every point, fitted as one curve over all the data.
''' </summary>
Public Class LvCubicSpline1Way
    Inherits LvCurveFit
    Private _im As IInterpolationMethod
    Private _xv As List(Of Double) = New List(Of Double)
    Private _yv As List(Of Double) = New List(Of Double)

    Public Sub New(ByVal x() As Double, ByVal y() As Double, ByVal sensorCapacity As Double)

        MyBase.New(x, y, sensorCapacity)

        'perform at least 4 point fit, if and only if 4 or more points
        '----------------
        For i As UInt16 = 0 To x.Length - 1
            _xv.Add(x(i))
            _yv.Add(y(i))
        Next

    End Sub

    Public Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double), ByVal sensorCapacity As Double)

        MyBase.New(x, y, sensorCapacity)

        'perform at least 4 point fit, if and only if 4 or more points
        '----------------
        _xv = x
        ' The caller's lists are kept, not copied, so changes the caller makes to them before Fit
        ' reach the spline. The base class works from its own copies.
        _yv = y

    End Sub

    Public Overrides Sub Fit()

        'If less than 4 points, can't fit
        If _xv.Count < 4 Then
            ' With fewer than four points no spline is built and _im stays Nothing, so y must not
            ' be called.
            _isFitted = False
            Return
        End If

        Try

            _im = Interpolation.CreateNaturalCubicSpline(_xv, _yv)
            _isFitted = True

        Catch ex As Exception

            MsgBox(ex.Message)
            _isFitted = False

        End Try

    End Sub

    Public Overrides ReadOnly Property FitMethod() As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.CubicSpline1Way
        End Get
    End Property

    Public Overrides Function RSquared() As Double
        Return 1.0# 'data went through all points, r squared value would be 1
    End Function

    Public Overrides Function y(ByVal x As Double) As Double


        ' Valid only after a successful Fit; before that _im is Nothing.
        Return _im.Interpolate(x)

    End Function

End Class
