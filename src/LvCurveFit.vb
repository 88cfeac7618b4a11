' Defines the shared base for every curve fit: it copies the measured x and y points, finds where
' the load turns back, and holds the fitted state that subclasses set in Fit. Subclasses supply
' Fit, y, RSquared and FitMethod. The error percentages and XTare then evaluate y at the measured
' or tare points and scale the error by the sensor capacity. Callers are expected to construct the
' object, call Fit, check IsFitted, and only then read values.
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports System.Math
Imports System

Public MustInherit Class LvCurveFit

    '"generic" abstract classs that all curve fit types will inherit

    Public Enum Enum_FIT_TYPE As Integer
        Linear = 1
        Quadratic = 2
        Cubic = 3
        Pwl = 4
        PwlOffset = 5
        Pwl2Way = 6
        Cubic2Way = 7
        CubicSpline1Way = 8
        CubicSpline2Way = 9
        PolyFitOrderN = 10
    End Enum

    'Member variables of base class
    Protected _x() As Double
    Protected _y() As Double
    Protected _isFitted As Boolean = False
    Protected _sensorCapacity As Double = 1.0#
    Protected _isOneWayLoad As Boolean = False
    Private _zeroReturnPercent As Double
    Protected _xTare As Double
    Protected _yTare As Double
    ''' <summary>
    ''' Holds the index of the last point before x starts to shrink in magnitude, or the last index
    ''' for one-way data; two-way subclasses split their points here.
    ''' </summary>
    Protected _topIndex As UInt16 = 0

    'abstract methods that child classes must impliment
    '--------------------------------------------------
    Public MustOverride Sub Fit()
    Public MustOverride Function y(ByVal x As Double) As Double
    Public MustOverride Function RSquared() As Double
    Public MustOverride ReadOnly Property FitMethod As Enum_FIT_TYPE

    ''' <summary>
    ''' Both constructors throw ArgumentException when the lengths differ. An empty input also
    ''' throws, because CUShort(-1) overflows when the top index is set.
    ''' </summary>
    Public Sub New(ByVal x() As Double, ByVal y() As Double, ByVal sensorCapacity As Double)
        'Sub is common to all lvcurvefit child classes

        Dim i As Short, j As Short

        If x.Length <> y.Length Then
            Throw New ArgumentException("x and y sizes not equal")
        End If

        _sensorCapacity = sensorCapacity

        '----initialize members-----
        ReDim _x(x.Length - 1)
        ReDim _y(x.Length - 1)
        _isOneWayLoad = True

        'copy input arrays into member arrays
        '-------------------------------------
        For i = 0 To _x.Length - 1
            _x(i) = x(i)
            _y(i) = y(i)
        Next

        '----------determine loading type---------------

        _isOneWayLoad = True

        'top of load curve is where x changes direction

        _topIndex = CUShort(_x.Length - 1)

        ' The first j where the magnitude of x drops marks the turn, so negative loading works
        ' too: for x = {-1,-3,-5,-3,-1} the loop stops at j = 2. Equal neighbours do not count as
        ' a turn.
        For j = 0 To _x.Length - 2
            If Math.Abs(_x(j)) > Abs(_x(j + 1)) Then
                _isOneWayLoad = False
                _topIndex = CUShort(j)
                Exit For
            End If
        Next

    End Sub

    Public Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double), ByVal sensorCapacity As Double)
        'Common to all subclasses

        Dim i As Short, j As Short

        If x.Count <> y.Count Then
            Throw New ArgumentException("x and y sizes not equal")
        End If

        _sensorCapacity = sensorCapacity

        '----initialize members-----
        ReDim _x(x.Count - 1)
        ReDim _y(x.Count - 1)
        _isOneWayLoad = True

        'copy input arrays into member arrays
        '-------------------------------------
        For i = 0 To _x.Length - 1
            _x(i) = x(i)
            _y(i) = y(i)
        Next

        '----------determine loading type---------------

        _isOneWayLoad = True

        'top of load curve is where x changes direction

        _topIndex = CUShort(_x.Length - 1)

        For j = 0 To _x.Length - 2
            If Math.Abs(_x(j)) > Abs(_x(j + 1)) Then
                _isOneWayLoad = False
                _topIndex = CUShort(j)
                Exit For
            End If
        Next

    End Sub
    Public WriteOnly Property XTare() As Double
        Set(ByVal value As Double)

            _xTare = value
            ' The tare output is computed from the current fit at once, so set this only after
            ' Fit. For fits whose single-argument y throws, setting it throws.
            _yTare = y(_xTare)

        End Set
    End Property

    Public ReadOnly Property YTare() As Double
        Get
            Return _yTare
        End Get
    End Property

    Public ReadOnly Property IsOneWayLoad() As Boolean
        Get

            Return _isOneWayLoad

        End Get
    End Property

    Public ReadOnly Property FullScaleErrorPercent() As Double
        Get

            Dim y_meas As Double, y_calc As Double, max_err As Double = 0.0#
            Dim i As UInt16

            For i = CUShort(LBound(_x)) To CUShort(UBound(_x))

                y_meas = _y(i)
                y_calc = y(_x(i))
                max_err = System.Math.Max(max_err, System.Math.Abs(y_calc - y_meas))

            Next


            ' Gives the largest absolute residual over all points as a percent of capacity; a
            ' residual of 0.5 with capacity 100 gives 0.5.
            Return System.Math.Abs(max_err) / _sensorCapacity * 100.0#

        End Get
    End Property

    Public ReadOnly Property FullScaleErrorPercentWithTare() As Double
        Get

            Dim y_meas As Double, y_calc As Double, max_err As Double = 0.0#
            Dim i As UInt16

            Dim y0 As Double = y(_x(0))

            For i = CUShort(LBound(_x)) To CUShort(UBound(_x))

                y_meas = _y(i)
                ' Only the fitted values are shifted, so that the fit reads zero at the first
                ' point; the measured values are compared unshifted.
                y_calc = y(_x(i)) - y0
                max_err = System.Math.Max(max_err, System.Math.Abs(y_calc - y_meas))

            Next


            Return System.Math.Abs(max_err) / _sensorCapacity * 100.0#

        End Get
    End Property

    Public ReadOnly Property ZeroReturnErrorPercent() As Double
        Get

            'not applicable to one way loading curves
            If _isOneWayLoad Then
                ' This value marks the result as not applicable, because one-way data has no
                ' return leg.
                Return -9999.0#
            Else
                Debug.Print(CStr(_y(0)))
                Debug.Print(CStr(y(_x(0))))
                ' Compares the residual at the first point with the residual at the last point.
                ' Residuals of 0.2 and -0.3 with capacity 100 give 0.5.
                Return Abs(_y(0) - y(_x(0)) - (_y(UBound(_x)) - y(_x(UBound(_x))))) * 100.0# / _sensorCapacity
            End If

        End Get
    End Property

    Public ReadOnly Property IsFitted() As Boolean
        Get
            Return _isFitted
        End Get
    End Property

End Class
