' Fits two separate cubic polynomials to a load cycle, one to the rising points and one to the
' returning points, splitting the data at the turning index found by the base class. Fit builds
' and fits an LvCubicFitMathNet for each part, and the object counts as fitted only when both
' succeed. The caller reads values through the two-argument y and picks the curve there. The
' single-argument y and RSquared throw, so base members that call y, such as the error percentages
' and XTare, throw as well.
Option Explicit On
Option Infer On

Imports LvCurveFitLib.LvCubicFitMathNet
Imports System.Collections.Generic
Imports System
Public Class LvCubic2WayFit
    Inherits LvCurveFit
    Private _cFitUpOnly As LvCubicFitMathNet
    Private _cFitDownOnly As LvCubicFitMathNet

    Public Enum Enum_CurveToUse As Integer
        XGoingUp = 1
        XComingDown = 2
    End Enum

    Public Sub New(ByVal x() As Double, ByVal y() As Double, ByVal sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
    End Sub

    Public Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double), ByVal sensorCapacity As Double)

        MyBase.New(x, y, sensorCapacity)

    End Sub

    Public Overrides Sub Fit()

        Dim x As New List(Of Double)
        Dim y As New List(Of Double)

        Try

            _isFitted = False

            ' The rising part covers indices 0 through _topIndex, so this test asks for at least
            ' four points. For x = {0,1,2,3,4,3,2,1,0} the turn is at 4, which gives five points
            ' each way, with the peak shared by both parts.
            If _topIndex >= 3 Then

                For i As UInt16 = 0 To _topIndex
                    x.Add(_x(i))
                    y.Add(_y(i))
                Next

                _cFitUpOnly = New LvCubicFitMathNet(x, y, _sensorCapacity)
                _cFitUpOnly.Fit()
                If _x.Length - _topIndex >= 4 Then

                    x.Clear()
                    y.Clear()

                    For i As UInt16 = _topIndex To _x.Length - 1
                        x.Add(_x(i))
                        y.Add(_y(i))
                    Next

                    _cFitDownOnly = New LvCubicFitMathNet(x, y, _sensorCapacity)
                    _cFitDownOnly.Fit()
                    _isFitted = _cFitUpOnly.IsFitted AndAlso _cFitDownOnly.IsFitted

                End If

            End If

        Catch ex As Exception
            _isFitted = False
        End Try

    End Sub
    Public Overrides ReadOnly Property FitMethod() As Enum_FIT_TYPE
        Get
            Return Enum_FIT_TYPE.Cubic2Way
        End Get
    End Property

    Public Overrides Function RSquared() As Double
        Throw New NotImplementedException
    End Function

    Public Overrides Function y(ByVal x As Double) As Double
        Throw New NotImplementedException("Must call special function for Cubic 2Way Fit Specifying which curve to use")
    End Function

    ''' <summary>
    ''' A direction outside the two enum values matches no case, so the result stays 0.
    ''' </summary>
    Public Overloads Function y(ByVal x As Double, ByVal direction As Enum_CurveToUse) As Double

        Select Case direction

            Case Enum_CurveToUse.XGoingUp
                y = _cFitUpOnly.y(x)

            Case Enum_CurveToUse.XComingDown
                y = _cFitDownOnly.y(x)

        End Select

    End Function

End Class
