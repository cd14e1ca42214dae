''' <summary>
''' Point or vector in XY.
''' </summary>
Public Class clsPoint
    Private myX As Double
    Private myY As Double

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

    ''' <summary>
    ''' The only constructor, so every point must be given both coordinates.
    ''' </summary>
    Public Sub New(ByVal aX As Double, ByVal aY As Double)
        myX = aX
        myY = aY
    End Sub

    ''' <summary>
    ''' Lifts the point into 3D at the given height, leaving this point unchanged.
    ''' </summary>
    Public Function Point3d(ByVal z As Double) As clsPoint3d
        Return New clsPoint3d(myX, myY, z)
    End Function

    ''' <summary>
    ''' Returns a new point and leaves both operands unchanged, e.g. (3, 4) - (1, 1) gives (2, 3).
    ''' </summary>
    Public Shared Operator -(ByVal p1 As clsPoint, ByVal p2 As clsPoint) As clsPoint
        Return New clsPoint(p1.x - p2.x, p1.y - p2.y)
    End Operator

End Class
