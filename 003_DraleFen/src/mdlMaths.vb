Module mdlMaths
    Public Const pi As Double = Math.PI
    Public Const myTol As Double = 0.00001

    ''' <summary>
    ''' A tol of 0 means myTol.
    ''' </summary>
    Public Function IsSameDbl(ByVal a As Double, ByVal b As Double, ByVal tol As Double) As Boolean
        If tol = 0 Then tol = myTol
        Return Math.Abs(a - b) <= tol
    End Function

    ''' <summary>
    ''' Centre of the circle through three points in 3D; r is set to its radius. Collinear points
    ''' give a NaN or infinite centre.
    ''' </summary>
    Public Function ArcThrough3Points(ByVal p1 As clsPoint3d, ByVal p2 As clsPoint3d, ByVal p3 As clsPoint3d, ByRef r As Double) As clsPoint3d
        Dim a As clsPoint3d = p1 - p3
        Dim b As clsPoint3d = p2 - p3
        Dim n As clsPoint3d = a.Cross(b)
        Dim d As Double = 2 * n.Dot(n)
        r = a.Length * b.Length * (a - b).Length / Math.Sqrt(2 * d)
        Return p3 + (b * a.Dot(a) - a * b.Dot(b)).Cross(n) / d
    End Function

    ''' <summary>
    ''' Polar angle of (dx, dy) in 0..2π.
    ''' </summary>
    Public Function Angle(ByVal dx As Double, ByVal dy As Double) As Double
        Dim a As Double = Math.Atan2(dy, dx)
        If a < 0 Then a += 2 * pi
        If a >= 2 * pi Then a = 0
        Return a
    End Function

    ''' <summary>
    ''' Signed angle from v1 to v2 in -π..π, counterclockwise positive.
    ''' </summary>
    Public Function Angle(ByVal v1 As clsPoint, ByVal v2 As clsPoint) As Double
        Return Math.Atan2(v1.x * v2.y - v1.y * v2.x, v1.x * v2.x + v1.y * v2.y)
    End Function

End Module
