' Interpolates a two-way load cycle with two natural cubic splines from MathNet, one through the
' rising points and one through the returning points. The constructor rejects one-way data and
' splits the points at the base class's turning index. Fit then builds both splines, and the
' two-argument y evaluates the one the caller chooses. Because each spline passes through its own
' points, RSquared reports 1.
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports System
Imports MathNet
Imports MathNet.Numerics
Imports MathNet.Numerics.Interpolation

Public Class LvCubicSpline2Way
    Inherits LvCurveFit
    Public Enum Enum_CurveToUse As Integer
        XGoingUp = 1
        XComingDown = 2
    End Enum

    Private _imUpOnly As IInterpolationMethod
    Private _imDownOnly As IInterpolationMethod
    Private _xUpOnly As List(Of Double) = New List(Of Double)
    Private _xDownOnly As List(Of Double) = New List(Of Double)
    Private _yUpOnly As List(Of Double) = New List(Of Double)
    Private _yDownOnly As List(Of Double) = New List(Of Double)

    Public Sub New(ByVal x() As Double, ByVal y() As Double, ByVal sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        If Me.IsOneWayLoad Then Throw New Exception("Loading is not 2 way")
        PartitionUpAndDown()

    End Sub

    Public Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double), ByVal sensorCapacity As Double)

        MyBase.New(x, y, sensorCapacity)

        If Me.IsOneWayLoad Then Throw New Exception("Loading is not 2 way")
        PartitionUpAndDown()

    End Sub

    ''' <summary>
    ''' Both lists include the point at _topIndex, so the peak belongs to both curves. For x =
    ''' {0,2,4,6,8,6,4,2,0} the turn is at 4, and each list gets five points.
    ''' </summary>
    Private Sub PartitionUpAndDown()

        For i As UInt16 = 0 To _topIndex
            _xUpOnly.Add(_x(i))
            _yUpOnly.Add(_y(i))
        Next

        For i As UInt16 = _topIndex To _x.Length - 1
            _xDownOnly.Add(_x(i))
            _yDownOnly.Add(_y(i))
        Next


    End Sub

    Public Overrides Sub Fit()

        'If less than 4 points, can't fit
        If _xUpOnly.Count < 4 Or _xDownOnly.Count < 4 Then
            _isFitted = False
            Return
        End If

        'Two way data, partition data

        Try
            _imUpOnly = Interpolation.CreateNaturalCubicSpline(_xUpOnly, _yUpOnly)
            _imDownOnly = Interpolation.CreateNaturalCubicSpline(_xDownOnly, _yDownOnly)

            _isFitted = True

        Catch ex As Exception

            ' Errors from the spline builder are shown to the user in a message box and leave the
            ' object unfitted instead of reaching the caller.
            MsgBox(ex.Message)
            _isFitted = False

        End Try

    End Sub

    Public Overrides ReadOnly Property FitMethod() As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.CubicSpline2Way
        End Get
    End Property

    Public Overrides Function RSquared() As Double
        Return 1.0# 'data went through all points, r squared value would be 1
    End Function

    Public Overrides Function y(ByVal x As Double) As Double
        Throw New NotImplementedException("Must call special function for Pwl2Way Fit Specifying which curve to use")
    End Function

    ''' <summary>
    ''' XGoingUp selects the rising spline and any other value selects the returning one. Calling
    ''' this before a successful Fit leaves the spline as Nothing, so the call fails, the message is
    ''' shown and the exception is rethrown.
    ''' </summary>
    Public Overloads Function y(ByVal x As Double, ByVal direction As Enum_CurveToUse) As Double

        Try
            Select Case direction
                Case Enum_CurveToUse.XGoingUp
                    y = _imUpOnly.Interpolate(x)
                Case Else
                    y = _imDownOnly.Interpolate(x)
            End Select
        Catch ex As Exception
            ' After the message is shown the exception goes on to the caller.
            MsgBox(ex.Message)
            Throw
        End Try

    End Function

End Class
