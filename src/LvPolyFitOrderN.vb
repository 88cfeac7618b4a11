' Fits a least-squares polynomial of a caller-chosen order to the stored points and evaluates it
' through MathNet's Polynomial. The constructor records the order. Fit builds a matrix of powers
' of each x, solves it for the coefficients, keeps them in _poly and copies them into the
' inherited _k array. y evaluates _poly rather than the base order 1 to 3 formula, so Fit must
' succeed first.
Imports MathNet.Numerics.LinearAlgebra

Public Class LvPolyFitOrderN
    Inherits LvPolyFit
    Private _poly As MathNet.Numerics.Polynomial

    Public Sub New(x() As Double, y() As Double, sensorCapacity As Double, order As UInt16)
        MyBase.New(x, y, sensorCapacity)
        _order = order
    End Sub
    Public Sub New(x As List(Of Double), y As List(Of Double), sensorCapacity As Double, order As UInt16)
        MyBase.New(x, y, sensorCapacity)
        _order = order
    End Sub

    Public Overrides Sub Fit()
        Dim a()() As Double
        Dim pointCount As UInt16 = _x.Length
        Dim x(0 To pointCount - 1) As Double
        Dim y(0 To pointCount - 1) As Double

        For index As UInt16 = 0 To x.Length - 1
            x(index) = _x(index)
            y(index) = _y(index)
        Next

        ' Each row holds x^order down to x^0 from left to right, so for order 2 and x = 3 the row
        ' becomes 9, 3, 1.
        a = Matrix.CreateMatrixData(pointCount, _order + 1)
        For row As UInt16 = 0 To pointCount - 1
            ' set rightmost column (exponent ^0) 
            a(row)(_order) = 1
            For col As Int16 = _order - 1 To 0 Step -1
                ' set remaining columns from right to left as x^1...
                a(row)(col) = a(row)(col + 1) * x(row)
            Next col
        Next row

        Try
            Dim rhs As New Matrix(y, y.Length)
            Dim lhs As New Matrix(a)

            ' compute least squares solution 
            Dim result As Matrix = lhs.Solve(rhs)

            ' convert to double array and reverse order so that highest exponent is first
            Dim res() As Double = result.GetColumnVector(0)
            Array.Reverse(res)
            _poly = New MathNet.Numerics.Polynomial(res)

            ' The inherited array holds four entries, enough for order 3, so higher orders widen
            ' it to order+1 entries before the copy.
            If _order > 3 Then ReDim _k(_order)
            For index As Int16 = _poly.Order To 0 Step -1
                _k(index) = _poly(index)
            Next
            _isFitted = True

        Catch ex As Exception
            ' A failure while solving leaves the curve marked unfitted and _poly unchanged.
            _isFitted = False
        End Try

    End Sub
    Public Overrides ReadOnly Property FitMethod() As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.PolyFitOrderN
        End Get
    End Property

    Public ReadOnly Property Order As UInt16
        Get
            Return _order
        End Get
    End Property

    Public Overloads Overrides Function y(x As Double) As Double
        Return _poly.Evaluate(x)
    End Function
End Class
