''' <summary>
''' Base for fits stored as an array of Segment records.
''' </summary>
Public MustInherit Class LvPwlFit
    Inherits LvCurveFit

    Protected Class Segment
        Public x0 As Double ' An array of Segment has EXACTLY the same semantics as SEGMENT in the tkPwl program.
        ' This is purposeful - though it is no longer necessary.

        Public y0 As Double
        Public x1 As Double
        Public y1 As Double
        Public m As Double
        Public c As Double
    End Class

    Protected _nSegment As Int16
    ''' <summary>
    ''' Fixed 101 slots. Unset entries are Nothing, so PwlA or PwlB on them throw.
    ''' </summary>
    Protected _segment(0 To 100) As Segment
    Public Sub New(x() As Double, y() As Double, sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
    End Sub

    Public Sub New(x As List(Of Double), y As List(Of Double), sensorCapacity As Double)
        MyBase.New(x, y, sensorCapacity)
    End Sub

    Public Overrides MustOverride Sub Fit()

    Public ReadOnly Property nSegment() As Int16
        Get
            Return _nSegment
        End Get
    End Property

    ' Gradient of a give piecewise linear segment = NOTE: Segement data  must have been set up first!
    Default Public ReadOnly Property PwlA(i As Int16) As Double
        Get
            Return _segment(i).m
        End Get
    End Property

    Public ReadOnly Property PwlB(i As Int16) As Double
        Get
            Return _segment(i).c
        End Get
    End Property

    Public ReadOnly Property PwlIx(ixpNo As Int16) As Double
        Get
            ' Only interior points are valid, e.g. 5 points allow 1 to 3; the ends and anything
            ' else return 0.0, which can't be told from a real x of 0.
            If ixpNo > 0 And ixpNo <= _x.Length - 2 Then
                Return _x(ixpNo)
            Else
                Return 0.0
            End If
        End Get
    End Property

    Public MustOverride Overrides Function y(x As Double) As Double

End Class
