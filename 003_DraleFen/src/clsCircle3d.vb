''' <summary>
''' Circle held as a centre point and a radius in the XY plane, with points taken from polar angles
''' in radians measured from +x. Tangent and TangentLine give the counterclockwise direction, and
''' Distance measures counterclockwise arc length. The two Intersect overloads solve for the
''' crossings with a line or with another circle. Points built from angles have z = 0.
''' </summary>
Public Class clsCircle3d


    Private myCentre As clsPoint3d
    Private myRadius As Double

    Public Property Centre() As clsPoint3d
        Get
            Return myCentre
        End Get
        Set(value As clsPoint3d)
            myCentre = value
        End Set
    End Property

    Public Property Radius() As Double
        Get
            Return myRadius
        End Get
        Set(value As Double)
            myRadius = value
        End Set
    End Property

    Public Sub New(aCentre As clsPoint3d, aRadius As Double)
        Centre = aCentre.Copy
        Radius = aRadius

    End Sub

    Public Function Copy() As clsCircle3d
        Return New clsCircle3d(Centre, Radius)


    End Function

    Public Function Point(a As Double) As clsPoint3d
        Return New clsPoint3d(Centre.x + Radius * Math.Cos(a), Centre.y + Radius * Math.Sin(a), 0)

    End Function

    Public Function AngleFromPoint(aPoint As clsPoint3d) As Double
        Return Angle(aPoint.x - Centre.x, aPoint.y - Centre.y)
    End Function

    ''' <summary>
    ''' Unit tangent (-dy, dx)/D at angle a, a quarter turn counterclockwise from the radius; D is
    ''' the radius's size, measured again from the point.
    ''' </summary>
    Public Function Tangent(a As Double) As clsPoint3d
        Dim pt1 As clsPoint3d = Point(a)
        Dim Dx As Double, Dy As Double, D As Double
        Dy = -(pt1.y - Centre.y)
        Dx = (pt1.x - Centre.x)
        D = Math.Sqrt(Dy ^ 2 + Dx ^ 2)
        Return New clsPoint3d(Dy / D, Dx / D, 0)

    End Function

    Public Function TangentLine(a As Double) As clsLine3d
        Dim pt1 As clsPoint3d = Point(a)
        Dim Dx As Double, Dy As Double, D As Double
        Dy = -(pt1.y - Centre.y)
        Dx = (pt1.x - Centre.x)
        D = Math.Sqrt(Dy ^ 2 + Dx ^ 2)
        Return New clsLine3d(pt1.x, pt1.y, 0, pt1.x + Dy / D, pt1.y + Dx / D, 0)

    End Function

    ''' <summary>
    ''' Counterclockwise arc length from a1 to a2, adding a full turn when a2 is behind a1. Example:
    ''' Radius 1, a1 = 6 and a2 = 1 give 1 + 2·pi - 6 ≈ 1.283.
    ''' </summary>
    Public Function Distance(a1 As Double, a2 As Double) As Double
        If a1 <= a2 Then
            Return (a2 - a1) * Radius
        Else
            Return (a2 + (2 * pi - a1)) * Radius
        End If
    End Function

    Public Function Distance(p1 As clsPoint3d, p2 As clsPoint3d) As Double
        Dim a1 As Double, a2 As Double
        a1 = AngleFromPoint(p1)
        a2 = AngleFromPoint(p2)
        Return Distance(a1, a2)

    End Function

    Public Sub New()


    End Sub

    ''' <summary>
    ''' Solves |P1 + s(P2 - P1) - centre|² = r² as a quadratic in s. Example: for the unit circle at
    ''' the origin and the line (-2,0)-(2,0), a = 16, b = -16 and c = 3, so s is 0.75 or 0.25. By
    ''' default the smaller positive s wins, giving (-1,0); getSecond takes the larger, giving
    ''' (1,0).
    ''' </summary>
    Public Overloads Function Intersect(l1 As clsLine3d, Optional getSecond As Boolean = False) As clsPoint
        Dim a As Double, b As Double, c As Double
        Dim cx As Double, cy As Double, r As Double
        Dim s1 As Double, s2 As Double

        ' Exits early when the line lies farther than Radius from the centre; after that, Abs only
        ' absorbs rounding near tangency.
        If l1.DistanceToPoint(Centre) > Radius Then Return Nothing
        cx = Centre.x
        cy = Centre.y
        r = Radius
        a = (l1.X2 - l1.X1) ^ 2 + (l1.Y2 - l1.Y1) ^ 2
        b = 2 * ((l1.X2 - l1.X1) * (l1.X1 - cx) + (l1.Y2 - l1.Y1) * (l1.Y1 - cy))
        c = (l1.X1 - cx) ^ 2 + (l1.Y1 - cy) ^ 2 - r ^ 2
        s1 = (-b + Math.Sqrt(Math.Abs(b ^ 2 - 4 * a * c))) / (2 * a)
        s2 = (-b - Math.Sqrt(Math.Abs(b ^ 2 - 4 * a * c))) / (2 * a)
        If Not getSecond Then

            If s2 < s1 And s2 > 0 Then
                s1 = s2
            End If

        Else
            If s1 < s2 Then
                s1 = s2
            End If
        End If
        Return New clsPoint(l1.X1 + s1 * (l1.X2 - l1.X1), l1.Y1 + s1 * (l1.Y2 - l1.Y1))

    End Function

    ''' <summary>
    ''' The law of cosines gives theta, the angle at this centre between the line to c1's centre and
    ''' the line to a crossing. Turning that centre line by +theta or -theta and cutting it to
    ''' Radius puts its end P2 on one crossing. Returns Nothing when the circles are too far apart
    ''' or one lies inside the other.
    ''' </summary>
    Public Overloads Function Intersect(c1 As clsCircle3d, firstSolution As Boolean) As clsPoint3d
        'http://www.physicsforums.com/showthread.php?t=46699
        Dim theta As Double
        Dim d1 As clsLine3d

        If Centre.Dist(c1.Centre) > Radius + c1.Radius Then
            Return Nothing
        ElseIf Centre.Dist(c1.Centre) < Math.Abs(Radius - c1.Radius) Then
            Return Nothing
        Else
            d1 = New clsLine3d(Centre.Copy, c1.Centre.Copy)
            theta = Math.Acos((Radius * Radius + d1.Length * d1.Length - c1.Radius * c1.Radius) / (2 * Radius * d1.Length))
            If Not firstSolution Then
                theta = -theta
            End If
            d1.Rotate(theta)
            d1.Length = Radius
            Return d1.P2
        End If

    End Function

    Public Sub Move(x As Double, y As Double)
        myCentre.Move(x, y, 0)
    End Sub


    Public Sub Rotate(theta As Double)
        Centre.Rotate(theta)

    End Sub

End Class
