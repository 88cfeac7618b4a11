Imports System
Imports MathNet.Numerics
Imports System.Collections.Generic

''' <summary>
''' Least-squares straight line, built the same way as the cubic fit but with order 1.
''' </summary>
Public Class LvLinearFit
    Inherits LvPolyFit
    Public Overrides Sub Fit()
        Dim order As UInt16 = 1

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

        'Create 2D array for the matrix equatio
        Dim x_data()() As Double
        ' Each row is x, 1, so the solution comes back as slope, then intercept.
        x_data = LinearAlgebra.Matrix.CreateMatrixData(nPoints, order + 1)

        For i As UInt16 = 0 To nPoints - 1

            'set constant term (coeff has 1 for the constant term)
            x_data(i)(order) = 1.0#

            'set coeff
            For j As Short = order - 1 To 0 Step -1

                x_data(i)(j) = x_data(i)(j + 1) * x(i)

            Next

        Next

        Try ' Solving the matrix equation provides the values for the coefficients

            'Create mathnet.linearalgebra matrices
            Dim y_data_matrix As LinearAlgebra.Matrix = New LinearAlgebra.Matrix(y, y.Length)
            Dim x_data_matrix As LinearAlgebra.Matrix = New LinearAlgebra.Matrix(x_data)

            'solve for coeff
            Dim k_matrix As LinearAlgebra.Matrix = x_data_matrix.Solve(y_data_matrix)
            ' For the points (0,1), (1,3), (2,5), k is 2, 1 and is reversed to 1, 2. That gives
            ' _k(0) = 1 as the intercept and _k(1) = 2 as the slope.
            Dim k() As Double = k_matrix.GetColumnVector(0)

            'numerics stores coefficients in reverse order from me
            System.Array.Reverse(k)

            'create polynomial in order to access long form coefficients
            Dim p As Polynomial = New Polynomial(k)

            'store in local array
            For i As Short = p.Order To 0 Step -1
                Me._k(i) = p(i)
            Next

            _isFitted = True

        Catch ex As Exception
            ' A failed solve ends here, with the fit marked not fitted.
            _isFitted = False
        End Try
    End Sub

    Public Sub New(ByVal x() As Double, ByVal y() As Double, ByVal sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
        Me._order = 1
    End Sub

    Public Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double), ByVal sensorCapacity As Double)
        MyBase.new(x, y, sensorCapacity)
        Me._order = 1
    End Sub
    Public Overrides ReadOnly Property FitMethod() As LvCurveFit.Enum_FIT_TYPE
        Get
            Return LvCurveFit.Enum_FIT_TYPE.Linear
        End Get
    End Property

End Class
