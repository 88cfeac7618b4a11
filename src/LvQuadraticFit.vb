Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics

Public Class LvQuadraticFit
    Inherits LvPolyFit
    Public Sub New(x() As Double, y() As Double, sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        ' Makes the inherited y use the quadratic case.
        _order = 2
    End Sub
    Public Sub New(x As List(Of Double), y As List(Of Double), sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        _order = 2
    End Sub

    Public Overrides Sub Fit()
        Dim order As UInt16 = 2
        Dim a()() As Double
        ' More than 65535 points overflows UInt16 and throws before the Try.
        Dim pointCount As UInt16 = _x.Length
        Dim x(0 To pointCount - 1) As Double
        Dim y(0 To pointCount - 1) As Double

        For index As UInt16 = 0 To x.Length - 1
            x(index) = _x(index)
            y(index) = _y(index)
        Next

        ' Columns hold x², x and 1, e.g. x = 3 gives 9, 3, 1.
        a = Matrix.CreateMatrixData(pointCount, order + 1)
        For row As UInt16 = 0 To pointCount - 1
            ' set rightmost column (exponent ^0) 
            a(row)(order) = 1
            For col As Int16 = order - 1 To 0 Step -1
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
            ' After the reverse, res(0) is the constant term, matching _k's indexing.
            Array.Reverse(res)
            ' Once copied into _k, evaluation goes through the base y.
            Dim poly As New Polynomial(res)

            For index As Int16 = poly.Order To 0 Step -1
                _k(index) = poly(index)
            Next
            _isFitted = True

        Catch ex As Exception
            ' _k keeps the coefficients of any earlier successful fit.
            _isFitted = False
        End Try


    End Sub

    Public Overrides ReadOnly Property FitMethod() As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.Quadratic
        End Get
    End Property

End Class
