' Stand-in for the part of MathNet.Iridium that LvCurveFitLib calls, since no registry serves
' MathNet.Iridium. Only the called members are here; the numerical work is handed on to
' MathNet.Numerics 5.0.0.

Namespace MathNet.Numerics.LinearAlgebra

    ''' <summary>
    ''' A dense matrix of Double.
    ''' </summary>
    Public Class Matrix
        Private ReadOnly _m As Matrix(Of Double)

        Private Sub New(m As Matrix(Of Double))
            _m = m
        End Sub

        ''' <summary>
        ''' The matrix with these rows.
        ''' </summary>
        Public Sub New(rows As Double()())
            Me.New(Matrix(Of Double).Build.DenseOfRowArrays(rows))
        End Sub

        ''' <summary>
        ''' The matrix of the given number of rows whose columns are packed one after another in values;
        ''' with as many values as rows, a single column.
        ''' </summary>
        Public Sub New(values As Double(), rows As Integer)
            Me.New(Matrix(Of Double).Build.DenseOfColumnMajor(rows, values.Length \ rows, values))
        End Sub

        ''' <summary>
        ''' Zeroed rows for the row constructor.
        ''' </summary>
        Public Shared Function CreateMatrixData(rows As Integer, columns As Integer) As Double()()
            Dim data(rows - 1)() As Double
            For i As Integer = 0 To rows - 1
                data(i) = New Double(columns - 1) {}
            Next
            Return data
        End Function

        ''' <summary>
        ''' The X for which Me * X = b: the exact one for a square system, the least-squares one where
        ''' there are more rows than columns. Where the columns are not independent there is no unique
        ''' X, and this throws.
        ''' </summary>
        Public Function Solve(b As Matrix) As Matrix
            If _m.Rank() < _m.ColumnCount Then
                Throw New InvalidOperationException("The system has no unique solution.")
            End If
            Return New Matrix(_m.Solve(b._m))
        End Function

        Public Function GetColumnVector(j As Integer) As Double()
            Return _m.Column(j).ToArray()
        End Function
    End Class

End Namespace

Namespace MathNet.Numerics

    ''' <summary>
    ''' A polynomial whose coefficient i belongs to x^i.
    ''' </summary>
    Public Class Polynomial
        Private ReadOnly _coefficients As Double()

        Public Sub New(coefficients As Double())
            _coefficients = CType(coefficients.Clone(), Double())
        End Sub

        Public ReadOnly Property Order As Integer
            Get
                Return _coefficients.Length - 1
            End Get
        End Property

        Default Public ReadOnly Property Item(i As Integer) As Double
            Get
                Return _coefficients(i)
            End Get
        End Property

        ''' <summary>
        ''' Horner's rule; MathNet.Numerics' own Polynomial can't be named beside this one.
        ''' </summary>
        Public Function Evaluate(x As Double) As Double
            Dim sum As Double = 0
            For i As Integer = Order To 0 Step -1
                sum = sum * x + _coefficients(i)
            Next
            Return sum
        End Function
    End Class

End Namespace

Namespace MathNet.Numerics.Interpolation

    ''' <summary>
    ''' A curve through sample points.
    ''' </summary>
    Public Interface IInterpolationMethod
        Function Interpolate(t As Double) As Double
    End Interface

    ''' <summary>
    ''' Builds curves through sample points given in any order of x.
    ''' </summary>
    Public NotInheritable Class Interpolation
        Private Sub New()
        End Sub

        Public Shared Function CreateNaturalCubicSpline(points As IList(Of Double), values As IList(Of Double)) As IInterpolationMethod
            Return New Curve(CubicSpline.InterpolateNatural(points, values))
        End Function

        Public Shared Function CreateLinearSpline(points As IList(Of Double), values As IList(Of Double)) As IInterpolationMethod
            Return New Curve(LinearSpline.Interpolate(points, values))
        End Function

        Private Class Curve
            Implements IInterpolationMethod
            Private ReadOnly _interpolation As IInterpolation

            Public Sub New(interpolation As IInterpolation)
                _interpolation = interpolation
            End Sub

            Public Function Interpolate(t As Double) As Double Implements IInterpolationMethod.Interpolate
                Return _interpolation.Interpolate(t)
            End Function
        End Class
    End Class

End Namespace
