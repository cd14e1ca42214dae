''' <summary>
''' Point or vector in 3D. Equality holds within myTol of distance.
''' </summary>
Public Class clsPoint3d
    ''' <summary>
    ''' The parameterless constructor leaves all three fields at 0, the origin.
    ''' </summary>
    Private myX As Double
    Private myY As Double
    Private myZ As Double

    Public Property x() As Double
        Get
            Return myX
        End Get
        Set(ByVal value As Double)
            myX = value
        End Set
    End Property

    Public Property y() As Double
        Get
            Return myY
        End Get
        Set(ByVal value As Double)
            myY = value
        End Set
    End Property

    Public Property z() As Double
        Get
            Return myZ
        End Get
        Set(ByVal value As Double)
            myZ = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal aX As Double, ByVal aY As Double, ByVal aZ As Double)
        myX = aX
        myY = aY
        myZ = aZ
    End Sub

    ''' <summary>
    ''' Gives an independent object, so a caller such as the clsLine3d constructor does not share
    ''' end points with its source.
    ''' </summary>
    Public Function Copy() As clsPoint3d
        Return New clsPoint3d(myX, myY, myZ)
    End Function

    ''' <summary>
    ''' Setting rescales the vector to the given length, keeping its direction.
    ''' </summary>
    Public Property Length() As Double
        Get
            ' Euclidean norm, e.g. (3, 4, 0) gives 5.
            Return Math.Sqrt(myX * myX + myY * myY + myZ * myZ)
        End Get
        Set(ByVal value As Double)
            ' Normalise then scale, e.g. (3, 4, 0) set to length 10 becomes (0.6, 0.8, 0) and then
            ' (6, 8, 0). A zero vector turns every component into NaN, since 1/0 is infinity and 0
            ' times infinity is NaN.
            Normalise()
            Scale(value)
        End Set
    End Property

    Public Sub Normalise()
        Scale(1 / Length)
    End Sub

    ''' <summary>
    ''' Changes this object in place, unlike operator *, which returns a new point.
    ''' </summary>
    Public Sub Scale(ByVal f As Double)
        myX *= f
        myY *= f
        myZ *= f
    End Sub

    Public Function Dot(ByVal p As clsPoint3d) As Double
        Return myX * p.x + myY * p.y + myZ * p.z
    End Function

    Public Function Cross(ByVal p As clsPoint3d) As clsPoint3d
        ' Right-handed, e.g. (1, 0, 0) cross (0, 1, 0) gives (0, 0, 1).
        Return New clsPoint3d(myY * p.z - myZ * p.y, myZ * p.x - myX * p.z, myX * p.y - myY * p.x)
    End Function

    Public Function Dist(ByVal p As clsPoint3d) As Double
        Return (Me - p).Length
    End Function

    ''' <summary>
    ''' Returns a three-element Double array in x, y, z order, typed as Object.
    ''' </summary>
    Public Function SafeArray2() As Object
        Dim a(2) As Double
        a(0) = myX
        a(1) = myY
        a(2) = myZ
        Return a
    End Function

    Public Function Point2D() As clsPoint
        Return New clsPoint(myX, myY)
    End Function

    ''' <summary>
    ''' Treats the arguments as an offset, not a target position.
    ''' </summary>
    Public Sub Move(ByVal dx As Double, ByVal dy As Double, ByVal dz As Double)
        myX += dx
        myY += dy
        myZ += dz
    End Sub

    Public Sub Move(ByVal p As clsPoint3d)
        Move(p.x, p.y, p.z)
    End Sub

    Public Sub Rotate(ByVal theta As Double)
        RotateAboutZ(theta)
    End Sub

    ''' <summary>
    ''' Counterclockwise about the Z axis through the origin; z is unchanged.
    ''' </summary>
    Public Sub RotateAboutZ(ByVal theta As Double)
        ' newX is held apart because the new y still needs the old x. For example, (1, 0) by pi/2
        ' gives (0, 1), up to rounding.
        Dim c As Double = Math.Cos(theta)
        Dim s As Double = Math.Sin(theta)
        Dim newX As Double = myX * c - myY * s
        myY = myX * s + myY * c
        myX = newX
    End Sub

    Public Sub RotateAboutPoint(ByVal c As clsPoint, ByVal theta As Double)
        ' Shifts so that c is the origin, rotates, then shifts back; c's own z is never used. For
        ' example, (2, 1) about (1, 1) by pi/2 goes to (1, 0), then (0, 1), then (1, 2).
        Move(-c.x, -c.y, 0)
        RotateAboutZ(theta)
        Move(c.x, c.y, 0)
    End Sub

    Public Sub Save(ByVal sw As IO.StreamWriter)
        ' One value per line in x, y, z order, the order Load reads them back. Both WriteLine and
        ' CDbl use the current culture's number format.
        sw.WriteLine(myX)
        sw.WriteLine(myY)
        sw.WriteLine(myZ)
    End Sub

    Public Sub Load(ByVal sr As IO.StreamReader)
        ' A line that is not a number makes CDbl throw, leaving any earlier fields already
        ' overwritten.
        myX = CDbl(sr.ReadLine)
        myY = CDbl(sr.ReadLine)
        myZ = CDbl(sr.ReadLine)
    End Sub

    ''' <summary>
    ''' The arithmetic operators always return a new point and never change their operands.
    ''' </summary>
    Public Shared Operator +(ByVal p1 As clsPoint3d, ByVal p2 As clsPoint3d) As clsPoint3d
        Return New clsPoint3d(p1.x + p2.x, p1.y + p2.y, p1.z + p2.z)
    End Operator

    Public Shared Operator -(ByVal p1 As clsPoint3d, ByVal p2 As clsPoint3d) As clsPoint3d
        Return New clsPoint3d(p1.x - p2.x, p1.y - p2.y, p1.z - p2.z)
    End Operator

    Public Shared Operator *(ByVal p1 As clsPoint3d, ByVal f As Double) As clsPoint3d
        Return New clsPoint3d(p1.x * f, p1.y * f, p1.z * f)
    End Operator

    Public Shared Operator /(ByVal p1 As clsPoint3d, ByVal f As Double) As clsPoint3d
        ' Division by zero gives infinite or NaN components rather than an exception.
        Return New clsPoint3d(p1.x / f, p1.y / f, p1.z / f)
    End Operator

    Public Shared Operator =(ByVal p1 As clsPoint3d, ByVal p2 As clsPoint3d) As Boolean
        ' Calls Dist on p1 with p2, so testing against Nothing with = throws; use Is Nothing for
        ' null tests.
        Return IsSameDbl(p1.Dist(p2), 0, 0)
    End Operator

    Public Shared Operator <>(ByVal p1 As clsPoint3d, ByVal p2 As clsPoint3d) As Boolean
        ' Defined through =, so both operators share the same tolerance.
        Return Not p1 = p2
    End Operator

End Class
