Imports MathNet.Numerics.Interpolation

''' <summary>
''' Splits the points at _topIndex into a loading curve and an unloading curve, each its own linear
''' spline.
''' </summary>
Public Class LvPwl2Way
    Inherits LvCurveFit
    Private _imUpOnly As IInterpolationMethod
    Private _imDownOnly As IInterpolationMethod
    Private _xUpOnly As New List(Of Double)                  ' if two way, has only points from base to peak
    Private _xDownOnly As New List(Of Double)                ' if two way, has only points from peak to base to allo
    Private _yUpOnly As New List(Of Double)                  ' if two way, has only points from base to peak
    Private _yDownOnly As New List(Of Double)                ' if two way, has only points from peak to base to allo
    Public Enum Enum_CurveToUse
        XGoingUp = 1
        XComingDown = 2
    End Enum


    ' If es setup loading the x,y arrays in input order, so after partitioning we have to decide which curve is up and which is down

    Public Sub New(x() As Double, y() As Double, sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        ' One-way data throws here, so no instance ever exists for it.
        If IsOneWayLoad Then
            Throw New Exception("Loading is not 2 way")
        End If
        PartitionUpAndDown()
    End Sub

    Public Sub New(x As List(Of Double), y As List(Of Double), sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        If IsOneWayLoad Then
            Throw New Exception("Loading is not 2 way")
        End If
        PartitionUpAndDown()
    End Sub

    Private Sub PartitionUpAndDown()
        ' have determined the top pt - all other points are either in up link just before top or in down link 
        For index As UInt16 = 0 To _topIndex
            ' _topIndex is included in both halves, so the two curves share the peak point.
            _xUpOnly.Add(_x(index))
            _yUpOnly.Add(_y(index))
        Next
        ' Now add the down ones
        For index As UInt16 = _topIndex To _x.Length - 1
            ' Points are kept in input order, from the peak back towards the base.
            _xDownOnly.Add(_x(index))
            _yDownOnly.Add(_y(index))
        Next
    End Sub


    Public Overrides Sub Fit()
        ' Each half needs 4 points, counting the shared peak, so at least 7 points in total.
        If _xUpOnly.Count < 4 Or _xDownOnly.Count < 4 Then
            _isFitted = False
            Exit Sub
        End If
        Try
            _imUpOnly = Interpolation.CreateLinearSpline(_xUpOnly, _yUpOnly)
            _imDownOnly = Interpolation.CreateLinearSpline(_xDownOnly, _yDownOnly)
            _isFitted = True
        Catch ex As Exception
            MsgBox(ex.Message)
            _isFitted = False
        End Try
    End Sub

    Public Overrides ReadOnly Property FitMethod As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.Pwl2Way
        End Get
    End Property

    Public Overrides Function RSquared() As Double
        Return 1.0
    End Function

    ' forces the user to choose an interpolation - for a 2 way fit it should be based on the direction of x as only one of the upLink or downLink curves will return any y meaningful value given an x value
    Public Overrides Function y(x As Double) As Double
        ' Always throws; a caller holding an LvCurveFit reference must cast and use the overload
        ' with a direction.
        Throw New NotImplementedException("Must call special function for Pwl2Way Fit Specifying which curve to use")
    End Function

    Public Overloads Function y(x As Double, direction As Enum_CurveToUse) As Double

        Try
            ' Every value other than XGoingUp, including undefined ones, uses the unloading curve.
            Select Case direction
                Case Enum_CurveToUse.XGoingUp
                    Return _imUpOnly.Interpolate(x)
                Case Else
                    Return _imDownOnly.Interpolate(x)
            End Select

        Catch ex As Exception
            ' After the message the exception goes on to the caller. Calling before a successful Fit ends here.
            MsgBox(ex.Message)
            Throw
        End Try


    End Function

End Class
