''' <summary>
''' Line segment from P1 to P2. Intersect works in XY; Intersect2 in 3D for coplanar lines. Both
''' treat the lines as infinite and return Nothing for parallel lines.
''' </summary>
Public Class clsLine3d
    Private myP1 As clsPoint3d
    Private myP2 As clsPoint3d

    Public Property P1() As clsPoint3d
        Get
            Return myP1
        End Get
        Set(ByVal value As clsPoint3d)
            myP1 = value
        End Set
    End Property

    Public Property P2() As clsPoint3d
        Get
            Return myP2
        End Get
        Set(ByVal value As clsPoint3d)
            myP2 = value
        End Set
    End Property

    Public ReadOnly Property X1() As Double
        Get
            Return myP1.x
        End Get
    End Property

    Public ReadOnly Property Y1() As Double
        Get
            Return myP1.y
        End Get
    End Property

    Public ReadOnly Property Z1() As Double
        Get
            Return myP1.z
        End Get
    End Property

    Public ReadOnly Property X2() As Double
        Get
            Return myP2.x
        End Get
    End Property

    Public ReadOnly Property Y2() As Double
        Get
            Return myP2.y
        End Get
    End Property

    Public ReadOnly Property Z2() As Double
        Get
            Return myP2.z
        End Get
    End Property

    Public Sub New()
        myP1 = New clsPoint3d
        myP2 = New clsPoint3d
    End Sub

    Public Sub New(ByVal aP1 As clsPoint3d, ByVal aP2 As clsPoint3d)
        myP1 = aP1.Copy
        myP2 = aP2.Copy
    End Sub

    Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double)
        myP1 = New clsPoint3d(x1, y1, z1)
        myP2 = New clsPoint3d(x2, y2, z2)
    End Sub

    ''' <summary>
    ''' Direction P2 - P1, as a new point.
    ''' </summary>
    Public Function Point() As clsPoint3d
        Return myP2 - myP1
    End Function

    ''' <summary>
    ''' Setting moves P2 along the line.
    ''' </summary>
    Public Property Length() As Double
        Get
            Return myP1.Dist(myP2)
        End Get
        Set(ByVal value As Double)
            Dim d As clsPoint3d = Point()
            d.Length = value
            myP2 = myP1 + d
        End Set
    End Property

    ''' <summary>
    ''' Turns P2 about P1 in XY.
    ''' </summary>
    Public Sub Rotate(ByVal theta As Double)
        myP2.RotateAboutPoint(myP1.Point2D, theta)
    End Sub

    ''' <summary>
    ''' Scales about P1; a negative factor turns the line round P1.
    ''' </summary>
    Public Sub Scale(ByVal f As Double)
        myP2 = myP1 + Point() * f
    End Sub

    Public Sub Reverse()
        Dim p As clsPoint3d = myP1
        myP1 = myP2
        myP2 = p
    End Sub

    ''' <summary>
    ''' XY intersection, given as the point on this line above it.
    ''' </summary>
    Public Function Intersect(ByVal l As clsLine3d) As clsPoint3d
        Dim d1 As clsPoint3d = Point()
        Dim a As New clsPoint3d(d1.x, d1.y, 0)
        Dim b As New clsPoint3d(l.X2 - l.X1, l.Y2 - l.Y1, 0)
        Dim den As Double = a.Cross(b).z
        If IsSameDbl(den / (a.Length * b.Length), 0, 0) Then Return Nothing
        Return myP1 + d1 * (((l.X1 - X1) * b.y - (l.Y1 - Y1) * b.x) / den)
    End Function

    ''' <summary>
    ''' 3D intersection of coplanar lines; for skew lines, the point on this line nearest the other.
    ''' </summary>
    Public Function Intersect2(ByVal l As clsLine3d) As clsPoint3d
        Dim d1 As clsPoint3d = Point()
        Dim d2 As clsPoint3d = l.Point
        Dim n As clsPoint3d = d1.Cross(d2)
        If IsSameDbl(n.Length / (d1.Length * d2.Length), 0, 0) Then Return Nothing
        Return myP1 + d1 * ((l.P1 - myP1).Cross(d2).Dot(n) / n.Dot(n))
    End Function

    ''' <summary>
    ''' Distance from p to the infinite line.
    ''' </summary>
    Public Function DistanceToPoint(ByVal p As clsPoint3d) As Double
        Return (p - myP1).Cross(Point).Length / Length
    End Function

End Class
