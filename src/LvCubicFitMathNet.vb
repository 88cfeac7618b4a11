Imports System
Imports MathNet.Numerics
Imports System.Collections.Generic

''' <summary>
''' Least-squares cubic fit, solved as a linear system with one row per data point.
''' </summary>
Public Class LvCubicFitMathNet
    Inherits LvPolyFit

    Public Sub New(ByVal x() As Double, ByVal y() As Double, ByVal sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        Me._order = 3
    End Sub

    Public Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double), ByVal sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        Me._order = 3
    End Sub

    Public Overrides Sub Fit()
        Dim order As UInt16 = 3

        ' More than 65535 points makes CUShort throw here, outside the Try, so Fit throws instead
        ' of marking the fit as failed.
        Dim nPoints As UInt16 = CUShort(_x.Length)
        Dim x() As Double
        ReDim x(nPoints - 1)
        Dim y() As Double
        ReDim y(nPoints - 1)

        For i As UInt16 = 0 To CUShort(x.Length - 1)
            x(i) = _x(i)
            y(i) = _y(i)
        Next

        'Create array of rows for the matrix equation
        Dim x_data()() As Double
        ' Each row holds x^3, x^2, x, 1, highest power first; for x = 2 the row is 8, 4, 2, 1.
        x_data = LinearAlgebra.Matrix.CreateMatrixData(nPoints, order + 1)

        For i As UInt16 = 0 To nPoints - 1

            'set constant term (coeff has 1 for the constant term)
            x_data(i)(order) = 1.0#

            'set powers of x for the remaining coefficients
            For j As Short = order - 1 To 0 Step -1

                ' Filled right to left, because each column is the one to its right times x.
                x_data(i)(j) = x_data(i)(j + 1) * x(i)

            Next

        Next

        Try ' Solving the matrix equation provides the values for the coefficients

            'Create mathnet.linearalgebra matrices
            Dim y_data_matrix As LinearAlgebra.Matrix = New LinearAlgebra.Matrix(y, y.Length)
            Dim x_data_matrix As LinearAlgebra.Matrix = New LinearAlgebra.Matrix(x_data)

            'solve for coeff
            Dim k_matrix As LinearAlgebra.Matrix = x_data_matrix.Solve(y_data_matrix)
            ' With more rows than columns, Solve returns the least-squares solution. k comes back
            ' highest power first: for y = 2x^3 + 1 it is 2, 0, 0, 1, reversed below to 1, 0, 0, 2
            ' so that index equals power.
            Dim k() As Double = k_matrix.GetColumnVector(0)

            'numerics stores coefficients in reverse order
            System.Array.Reverse(k)

            'create polynomial in order to access long form coefficients
            Dim p As Polynomial = New Polynomial(k)

            'store in local array
            For i As Short = p.Order To 0 Step -1
                ' _k(i) receives the coefficient of x^i.
                Me._k(i) = p(i)
            Next

            _isFitted = True

        Catch ex As Exception
            ' A failed solve ends here, with the fit marked not fitted.
            _isFitted = False
        End Try
    End Sub

    Public Overrides ReadOnly Property FitMethod() As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.Cubic
        End Get
    End Property

End Class
