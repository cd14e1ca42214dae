''' <summary>
''' Holds a local coordinate frame as an origin and three axis vectors, copied and normalised in the
''' constructor and again after Load. ConvertPt maps local coordinates to global ones as origin +
''' x·X + y·Y + z·Z, so with origin (1,1,0) and X axis (0,1,0) the local point (2,0,0) becomes
''' (1,3,0). ConvertBack subtracts the origin and takes a dot product with each axis, which reverses
''' ConvertPt when the axes are perpendicular. Save and Load use the same order: origin, then X, Y
''' and Z. Move acts on the origin alone and RotateAboutZ on all four, while AngleZ is the Z axis's
''' angle from global Z in radians.
''' </summary>
Public Class clsPlane
    Private myOrigin As clsPoint3d
    Private myXaxis As clsPoint3d
    Private myYaxis As clsPoint3d
    Private myZaxis As clsPoint3d

    Public Property Origin() As clsPoint3d
        Get
            Return myOrigin
        End Get
        Set(ByVal Value As clsPoint3d)
            myOrigin = Value
        End Set
    End Property
    Public Property Xaxis() As clsPoint3d
        Get
            Return myXaxis
        End Get
        Set(ByVal Value As clsPoint3d)
            myXaxis = Value
        End Set
    End Property
    Public Property Yaxis() As clsPoint3d
        Get
            Return myYaxis
        End Get
        Set(ByVal Value As clsPoint3d)
            myYaxis = Value
        End Set
    End Property
    Public Property Zaxis() As clsPoint3d
        Get
            Return myZaxis
        End Get
        Set(ByVal Value As clsPoint3d)
            myZaxis = Value
        End Set
    End Property

    Public Sub New(ByVal anOrigin As clsPoint3d, ByVal anXaxis As clsPoint3d, _
                   ByVal aYaxis As clsPoint3d, ByVal aZaxis As clsPoint3d)
        myOrigin = anOrigin.Copy
        myXaxis = anXaxis.Copy
        myYaxis = aYaxis.Copy
        myZaxis = aZaxis.Copy
        myXaxis.Normalise()
        myYaxis.Normalise()
        myZaxis.Normalise()
    End Sub
    Public Function Copy() As clsPlane
        Return New clsPlane(myOrigin, myXaxis, myYaxis, myZaxis)
    End Function

    Public Sub Save(ByVal sw As System.IO.StreamWriter)
        myOrigin.Save(sw)
        myXaxis.Save(sw)
        myYaxis.Save(sw)
        myZaxis.Save(sw)
    End Sub

    Public Sub Load(ByVal sr As System.IO.StreamReader)
        myOrigin.Load(sr)
        myXaxis.Load(sr)
        myYaxis.Load(sr)
        myZaxis.Load(sr)
        myXaxis.Normalise()
        myYaxis.Normalise()
        myZaxis.Normalise()
    End Sub

    Public Function ConvertPt(ByVal p1 As clsPoint3d) As clsPoint3d
        Return New clsPoint3d(myOrigin.x + myXaxis.x * p1.x + myYaxis.x * p1.y + _
                              myZaxis.x * p1.z, _
                              myOrigin.y + myXaxis.y * p1.x + myYaxis.y * p1.y + _
                              myZaxis.y * p1.z, _
                              myOrigin.z + myXaxis.z * p1.x + myYaxis.z * p1.y + _
                              myZaxis.z * p1.z)
    End Function
    Public Function ConvertLine(ByVal l1 As clsLine3d) As clsLine3d
        Return New clsLine3d(Me.ConvertPt(l1.P1), Me.ConvertPt(l1.P2))
    End Function

    Public Function ConvertBack(ByVal p1 As clsPoint3d) As clsPoint3d
        Dim myP As clsPoint3d
        myP = p1 - myOrigin
        Return New clsPoint3d(myXaxis.Dot(myP), _
                                   myYaxis.Dot(myP), _
                                   myZaxis.Dot(myP))
    End Function
    Public ReadOnly Property AngleZ() As Double
        Get
            Dim myZ As New clsPoint3d(0, 0, 1)
            Dim z1 As clsPoint3d
            z1 = myZaxis
            z1.Normalise()
            Return Math.Acos(myZ.Dot(z1))
        End Get
    End Property
    Public Sub Move(ByVal p1 As clsPoint3d)
        myOrigin.Move(p1)
    End Sub
    Public Sub RotateAboutZ(ByVal a1 As Double)
        myOrigin.RotateAboutZ(a1)
        myXaxis.RotateAboutZ(a1)
        myYaxis.RotateAboutZ(a1)
        myZaxis.RotateAboutZ(a1)
    End Sub

End Class
