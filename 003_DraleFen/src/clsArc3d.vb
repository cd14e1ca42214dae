' Models a circular arc held in a local 2D frame and placed in 3D by a clsPlane, building on
' clsCircle3d's centre and radius. Angle1 and Angle2 are the start and end angles in radians.
' Direction picks the sweep: 1 runs with increasing angle from Angle1 to Angle2, and -1 runs
' against it. Local 2D results such as StartPoint, PointAtDistance and the fillet points are
' computed first, and the 3D variants pass them through myPlane.ConvertPt. Save and Load use the
' same field order, and Load needs myPlane to exist already, which both constructors ensure.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Public Class clsArc3d
    Inherits clsCircle3d
    Private myAngle1 As Double
    Private myAngle2 As Double
    ''' <summary>
    ''' Read as 1 (angles increase from Angle1 to Angle2) or -1 (they decrease) by every branch in
    ''' the class.
    ''' </summary>
    Private myDirection As Integer
    ''' <summary>
    ''' Frame that maps local 2D coordinates into 3D; Reverse replaces it whole, and Move and
    ''' RotateAboutZ edit it in place.
    ''' </summary>
    Private myPlane As clsPlane

    Public Property Angle1() As Double
        Get
            Return myAngle1
        End Get
        Set(value As Double)
            myAngle1 = value
            ' Wraps the value into 0..2·pi by whole turns, e.g. 7.0 becomes about 0.717 and -1.0
            ' becomes about 5.283.
            While myAngle1 > 2 * pi
                myAngle1 -= 2 * pi
            End While
            While myAngle1 < 0
                myAngle1 += 2 * pi
            End While
        End Set
    End Property

    Public Property Direction() As Integer
        Get
            Return myDirection
        End Get
        Set(value As Integer)
            myDirection = value
        End Set
    End Property

    Public Property Plane() As clsPlane
        Get
            Return myPlane
        End Get
        Set(value As clsPlane)
            myPlane = value.Copy
        End Set
    End Property

    ''' <summary>
    ''' Treats a as the heading of the tangent at the start and converts it to the radial angle of
    ''' the point where the tangent has that heading: pi/2 is added for a decreasing sweep and
    ''' 3·pi/2 for an increasing one. Example: Direction 1 and a = 0 give Angle1 = 3·pi/2, the
    ''' bottom of the circle, where travel runs along +x.
    ''' </summary>
    Public Sub SetAngle1(a As Double)
        If Direction = -1 Then
            Angle1 = pi / 2 + a
        Else
            Angle1 = 3 * pi / 2 + a
        End If
        If Direction = 1 And Angle1 > Angle2 Then
            Angle1 -= 2 * pi
        End If
        If Direction = -1 And Angle1 < Angle2 Then
            Angle1 += 2 * pi
        End If
    End Sub

    Public Property Angle2() As Double
        Get
            Return myAngle2
        End Get
        Set(value As Double)
            myAngle2 = value
            While myAngle2 > 2 * pi
                myAngle2 -= 2 * pi
            End While
            While myAngle2 < 0
                myAngle2 += 2 * pi
            End While
        End Set
    End Property

    ''' <summary>
    ''' Same heading-to-radial conversion as SetAngle1, applied to the end of the arc; EndAngle
    ''' undoes it.
    ''' </summary>
    Public Sub SetAngle2(a As Double)
        If Direction = -1 Then
            Angle2 = pi / 2 + a
        Else
            Angle2 = 3 * pi / 2 + a
        End If
        If Direction = 1 And Angle1 > Angle2 Then
            Angle2 += 2 * pi
        End If
        If Direction = -1 And Angle1 < Angle2 Then
            Angle2 -= 2 * pi
        End If
    End Sub

    ''' <summary>
    ''' Sweep in radians from Angle1 to Angle2 along Direction, adding a full turn when the sweep
    ''' crosses zero. Example: Direction 1, Angle1 = 3·pi/2 and Angle2 = pi/2 give pi/2 + 2·pi -
    ''' 3·pi/2 = pi. Equal angles give 0, not a full circle.
    ''' </summary>
    Public Function IncludedAngle() As Double

        If Direction = 1 Then
            If myAngle1 > myAngle2 Then
                Return myAngle2 + 2 * pi - myAngle1
            Else
                Return myAngle2 - myAngle1
            End If
        Else
            If myAngle2 > myAngle1 Then
                Return myAngle1 + 2 * pi - myAngle2
            Else
                Return myAngle1 - myAngle2
            End If
        End If

    End Function

    Public Function IncludedAngleDegree() As Double
        Return IncludedAngle() * 180 / pi

    End Function

    ''' <summary>
    ''' Local 2D point with z fixed at 0; the centre's z is not used.
    ''' </summary>
    Public Function StartPoint() As clsPoint3d
        Return New clsPoint3d(Centre.x + Radius * Math.Cos(Angle1), Centre.y + Radius * Math.Sin(Angle1), 0)

    End Function

    ''' <summary>
    ''' The 3D variants take the local point and pass it through myPlane, so they follow Move and
    ''' RotateAboutZ while the 2D ones do not.
    ''' </summary>
    Public Function Centre3d() As clsPoint3d
        Return myPlane.ConvertPt(Centre)
    End Function

    Public Function StartPoint3d() As clsPoint3d
        Return myPlane.ConvertPt(StartPoint)

    End Function

    ''' <summary>
    ''' Inverse of SetAngle1: returns the tangent heading at the start. The result is not wrapped
    ''' and can be negative.
    ''' </summary>
    Public Function StartAngle() As Double
        If Direction = 1 Then
            Return Angle1 - 3 * pi / 2
        Else
            Return Angle1 - pi / 2
        End If

    End Function

    Public Function EndPoint() As clsPoint3d
        Return New clsPoint3d(Centre.x + Radius * Math.Cos(Angle2), Centre.y + Radius * Math.Sin(Angle2), 0)
    End Function

    Public Function EndPoint3d() As clsPoint3d
        Return myPlane.ConvertPt(EndPoint)
    End Function

    Public Function EndAngle() As Double
        If Direction = 1 Then
            Return Angle2 - 3 * pi / 2
        Else
            Return Angle2 - pi / 2
        End If

    End Function

    ''' <summary>
    ''' Arc length as Radius times the swept angle, computed on wrapped copies so the stored angles
    ''' are untouched. Example: Radius 2, Direction 1, a1 = 5.5 and a2 = 0.5 give 2 × (2·pi - 5.5 +
    ''' 0.5) ≈ 2.566.
    ''' </summary>
    Public Function Length() As Double
        Dim a1 As Double = Angle1
        Dim a2 As Double = Angle2
        While a1 > 2 * pi
            a1 -= 2 * pi
        End While
        While a2 > 2 * pi
            a2 -= 2 * pi
        End While
        While a1 < 0
            a1 += 2 * pi
        End While
        While a2 < 0
            a2 += 2 * pi
        End While
        If Direction = 1 Then
            If a1 <= a2 Then
                Return Radius * (a2 - a1)
            Else
                Return Radius * (2 * pi - a1 + a2)
            End If
        Else
            If a1 >= a2 Then
                Return Radius * (a1 - a2)
            Else
                Return Radius * (2 * pi - a2 + a1)
            End If

        End If


    End Function

    ''' <summary>
    ''' Projects the centre, start and end through the plane into 2D with Point2D. It returns the
    ''' magnitude of the Angle between the two radius vectors, so it measures the opening as seen in
    ''' that projection rather than in the arc's own plane.
    ''' </summary>
    Public ReadOnly Property PlanAngle() As Double
        Get
            Dim pt1 As clsPoint = myPlane.ConvertPt(Centre).Point2D
            Dim pt2 As clsPoint = myPlane.ConvertPt(StartPoint).Point2D
            Dim pt3 As clsPoint = myPlane.ConvertPt(EndPoint).Point2D
            Return Math.Abs(Angle(pt2 - pt1, pt3 - pt1))

        End Get
    End Property

    ''' <summary>
    ''' The arc length d divided by Radius is the angle turned, added or subtracted according to
    ''' Direction. Example: Radius 2, d = pi and Direction -1 give Angle1 - pi/2. A zero radius
    ''' returns Centre and skips the division.
    ''' </summary>
    Public Function DistanceAlongArc(d As Double) As clsPoint3d

        If Radius = 0 Then
            Return Centre
        Else
            Return Point(Angle1 + Direction * (d / Radius))
        End If

    End Function

    Public Function PointAtDistance3d(d As Double) As clsPoint3d
        If Radius = 0 Then
            Return myPlane.ConvertPt(Centre)
        Else
            Return myPlane.ConvertPt(Point(Angle1 + Direction * (d / Radius)))
        End If

    End Function

    Public Function PointAtDistance(d As Double) As clsPoint3d
        Return Point(Angle1 + Direction * (d / Radius))

    End Function

    ''' <summary>
    ''' Takes the unit radial vector, turns it a quarter turn counterclockwise to (-r.y, r.x), then
    ''' flips it by Direction. Example: at angle 0, r = (1, 0); Direction 1 gives (0, 1) and
    ''' Direction -1 gives (0, -1). A zero radius has no radial vector, so +x is returned.
    ''' </summary>
    Public Function TangentAtDistance(d As Double) As clsPoint3d
        If Radius = 0 Then
            Return New clsPoint3d(1, 0, 0)
        End If
        Dim r As clsPoint3d = Point(Angle1 + Direction * (d / Radius)) - Centre
        r.Normalise()
        Return New clsPoint3d(-r.y * myDirection, r.x * myDirection, 0)


    End Function

    ''' <summary>
    ''' Centre is left unset here because the base parameterless constructor assigns nothing; the
    ''' plane is the world frame at the origin.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        myPlane = New clsPlane(New clsPoint3d(0, 0, 0), _
                               New clsPoint3d(1, 0, 0), _
                               New clsPoint3d(0, 1, 0), _
                               New clsPoint3d(0, 0, 1))
    End Sub

    Public Sub New(aCentre As clsPoint3d, aRadius As Double, anAngle1 As Double, anAngle2 As Double, aDirection As Integer, aPlane As clsPlane)

        MyBase.New(aCentre, aRadius)
        Angle1 = anAngle1
        Angle2 = anAngle2
        Direction = aDirection
        Plane = aPlane.Copy

    End Sub

    Public Function Copy() As clsArc3d
        Return New clsArc3d(Centre, Radius, Angle1, Angle2, Direction, Plane)

    End Function

    ''' <summary>
    ''' Field order must match Load exactly: centre, radius, Angle1, Angle2, Direction, then plane.
    ''' </summary>
    Public Overloads Sub Save(sw As IO.StreamWriter)
        Centre.Save(sw)
        sw.WriteLine(Radius)
        sw.WriteLine(myAngle1)
        sw.WriteLine(myAngle2)
        sw.WriteLine(myDirection)
        myPlane.Save(sw)

    End Sub

    ''' <summary>
    ''' Centre is replaced with a new point before loading because the parameterless constructor
    ''' leaves it Nothing. myPlane is loaded in place, so it must already exist. The angles go
    ''' straight into the fields and skip the wrap in the setters.
    ''' </summary>
    Public Overloads Sub Load(sr As IO.StreamReader)
        Centre = New clsPoint3d
        Centre.Load(sr)
        Radius = CDbl(sr.ReadLine)
        myAngle1 = CDbl(sr.ReadLine)
        myAngle2 = CDbl(sr.ReadLine)
        myDirection = CInt(sr.ReadLine)
        myPlane.Load(sr)

    End Sub

    ''' <summary>
    ''' Compares the point's polar angle with the stored range, widened by myTol on each side, in
    ''' four cases split by sweep and wrap. Example: Direction 1 with Angle1 = 5.5 and Angle2 = 0.5
    ''' crosses zero, so an angle of 0.2 passes the Or test. With Direction -1 and Angle1 &lt;=
    ''' Angle2 the arc runs down through zero, so both outer ranges count as inside. Only the angle
    ''' is checked, not the distance from the centre.
    ''' </summary>
    Public Overloads Function PointLiesOnArc(p1 As clsPoint3d) As Boolean
        Dim a As Double = AngleFromPoint(p1)

        If myAngle1 <= myAngle2 And Direction = 1 Then
            If a >= myAngle1 - myTol And a <= myAngle2 + myTol Then
                Return True
            End If
        ElseIf myAngle1 > myAngle2 And Direction = 1 Then
            If a >= myAngle1 - myTol Or a <= myAngle2 + myTol Then
                Return True
            End If
        ElseIf myAngle1 <= myAngle2 And Direction = -1 Then
            If a <= myAngle1 + myTol Or a >= myAngle2 - myTol Then
                Return True
            End If
        ElseIf myAngle1 > myAngle2 And Direction = -1 Then
            If a <= myAngle1 + myTol And a >= myAngle2 - myTol Then
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Goes through a point so that AngleFromPoint renormalises the angle before the range test.
    ''' </summary>
    Public Overloads Function PointLiesOnArc(a As Double) As Boolean
        Return PointLiesOnArc(Point(a))

    End Function

    ''' <summary>
    ''' The base tangent points counterclockwise; scaling by Direction makes it follow the arc's
    ''' travel.
    ''' </summary>
    Public Overloads Function Tangent(a As Double) As clsPoint3d
        Tangent = MyBase.Tangent(a)
        Tangent.Scale(Direction)

    End Function

    ''' <summary>
    ''' Same construction as the base Tangent, (-dy, dx) divided by the distance, but for a given
    ''' point rather than one built from an angle; only the point's direction from the centre
    ''' matters.
    ''' </summary>
    Public Function TangentAtPoint(p1 As clsPoint3d) As clsPoint3d
        Dim Tangent As clsPoint3d
        Dim Dx As Double, Dy As Double, D As Double
        Dy = -(p1.y - Centre.y)
        Dx = (p1.x - Centre.x)
        D = Math.Sqrt(Dy ^ 2 + Dx ^ 2)
        Tangent = New clsPoint3d(Dy / D, Dx / D, 0)
        Tangent.Scale(Direction)
        Return Tangent

    End Function

    Public Overloads Function TangentLine(a As Double) As clsLine3d
        TangentLine = MyBase.TangentLine(a)
        TangentLine.Scale(Direction)

    End Function

    ''' <summary>
    ''' Line from the point at arc distance d to one unit along the tangent, in local 2D
    ''' coordinates; TangentLine3dDistance converts both ends through the plane instead.
    ''' </summary>
    Public Function TangentLineDistance(d As Double) As clsLine3d
        Dim p1 As clsPoint3d = PointAtDistance(d)
        Dim p2 As clsPoint3d = TangentAtDistance(d)
        p2 = p1 + p2
        Return New clsLine3d(p1, p2)

    End Function

    Public Function TangentLine3dDistance(d As Double) As clsLine3d
        Dim p1 As clsPoint3d = PointAtDistance(d)
        Dim p2 As clsPoint3d = TangentAtDistance(d)
        p2 = p1 + p2
        Return New clsLine3d(myPlane.ConvertPt(p1), myPlane.ConvertPt(p2))

    End Function

    ''' <summary>
    ''' Takes the base circle–line crossing, lifts it with Point3d(0), and keeps it only when its
    ''' angle lies on the arc. Returns Nothing when the line misses the circle or the crossing is
    ''' off the arc.
    ''' </summary>
    Public Overloads Function Intersect(l1 As clsLine3d) As clsPoint3d
        Dim r As clsPoint3d

        r = Intersect(l1, False)?.Point3d(0)
        If r Is Nothing Then
            Return Nothing
        ElseIf Not PointLiesOnArc(r) Then
            Return Nothing
        Else
            Return r
        End If


    End Function

    ''' <summary>
    ''' Extends the start tangent, with heading StartAngle, to the line y = h and returns the
    ''' segment from there to the start. Example: start (0, 10), h = 0 and StartAngle pi/4 (tan 1)
    ''' give p2 = (-10, 0). A start at or below h returns Nothing.
    ''' </summary>
    Public Function TangentToHeight(h As Double) As clsLine3d
        Dim p2 As clsPoint3d

        Dim p1 As clsPoint3d = StartPoint()
        ' A horizontal start tangent (angle 0 or ±π) never reaches height h.
        If IsSameDbl(Math.Tan(StartAngle()), 0, 0) Or p1.y <= h Then
            Return Nothing
        End If
        p2 = New clsPoint3d(p1.x - (p1.y - h) / Math.Tan(StartAngle()), h, 0)
        Return New clsLine3d(p2, p1)

    End Function


    ''' <summary>
    ''' a is a tangent heading, mapped to the touching point with the same quarter-turn offsets as
    ''' SetAngle1. The line runs d units from that point along a, reversed when aDir is -1. Example:
    ''' Direction 1 and a = 0 touch at the bottom of the circle, and the line runs along +x.
    ''' </summary>
    Public Function TangentAtAngle(a As Double, aDir As Integer, Optional d As Double = 1) As clsLine3d
        Dim p1 As clsPoint3d, p2 As clsPoint3d
        If Direction = -1 Then
            p1 = Point(pi / 2 + a)
            p2 = New clsPoint3d(p1.x + d * aDir * Math.Cos(a), p1.y + d * aDir * Math.Sin(a), 0)
            Return New clsLine3d(p1, p2)
        Else
            p1 = Point(3 * pi / 2 + a)
            p2 = New clsPoint3d(p1.x + d * aDir * Math.Cos(a), p1.y + d * aDir * Math.Sin(a), 0)
            Return New clsLine3d(p1, p2)
        End If

    End Function

    ''' <summary>
    ''' Finds where a tangent from pt1 touches the circle. b is Radius divided by the distance; b
    ''' &gt;= 1 means pt1 is on or inside the circle, so Nothing is returned. The Atan expression
    ''' equals Acos(b), because Atan(-b/Sqrt(1-b²)) is -Asin(b) and 2·Atan(1) is pi/2. x is measured
    ''' mirrored in x, which is why P1 uses -Cos. Angle2 is set to x as a side effect.
    ''' </summary>
    Function TangentToPoint(pt1 As clsPoint3d) As clsLine3d
        Dim x As Double, b As Double
        Dim e As New clsLine3d
        If pt1.x = Centre.x Then
            If pt1.y > Centre.y Then
                x = pi / 2
            Else
                x = 3 * pi / 2
            End If
        Else
            x = Math.Atan((pt1.y - Centre.y) / (Math.Abs(pt1.x - Centre.x)))

            If pt1.x > Centre.x Then
                x = pi - x
            End If
        End If
        b = Radius / pt1.Dist(Centre)
        If b >= 1 Then
            Return Nothing
        Else
            x = x - (Math.Atan(-b / Math.Sqrt(-b * b + 1)) + 2 * Math.Atan(1))

            e.P1.x = Centre.x - Radius * Math.Cos(x)
            e.P1.y = Centre.y + Radius * Math.Sin(x)
            e.P2.x = pt1.x
            e.P2.y = pt1.y

            Angle2 = x
            Return e
        End If
    End Function

    ''' <summary>
    ''' Handles only points more than myTol to the right of the centre. x is the point's elevation
    ''' from the centre; turning back by Acos(b) reaches the contact on the clockwise side, since
    ''' the radius there is perpendicular to the tangent. Example: centre (0, 0), Radius 1 and pt1
    ''' (2, 0) give b = 0.5, x = -pi/3 and contact (0.5, -0.866).
    ''' </summary>
    Function TangentToPointUp(pt1 As clsPoint3d) As clsLine3d
        Dim x As Double, b As Double
        Dim e As New clsLine3d
        If pt1.x < Centre.x + myTol Then
            Return Nothing
        Else
            x = Math.Atan((pt1.y - Centre.y) / (Math.Abs(pt1.x - Centre.x)))
            b = Radius / pt1.Dist(Centre)

            If b >= 1 Then
                Return Nothing
            Else
                x = x - Math.Acos(b)

                e.P1.x = Centre.x + Radius * Math.Cos(x)
                e.P1.y = Centre.y + Radius * Math.Sin(x)
                e.P2.x = pt1.x
                e.P2.y = pt1.y

                Return e
            End If
        End If
    End Function


    ''' <summary>
    ''' Centre is turned with Centre.Rotate, and both angles shift by the same theta and are wrapped
    ''' by the setters.
    ''' </summary>
    Public Overloads Sub Rotate(theta As Double)
        Centre.Rotate(theta)
        Angle1 += theta
        Angle2 += theta
    End Sub

    ''' <summary>
    ''' The end points are taken before the centre moves because StartPoint and EndPoint are built
    ''' from Centre; the angles are then read again around the new centre.
    ''' </summary>
    Public Overloads Sub RotateAboutPoint(p1 As clsPoint, theta As Double)
        Dim startPt As clsPoint3d = StartPoint()
        Dim endPt As clsPoint3d = EndPoint()
        Centre.RotateAboutPoint(p1, theta)
        startPt.RotateAboutPoint(p1, theta)
        endPt.RotateAboutPoint(p1, theta)
        Angle1 = AngleFromPoint(startPt)
        Angle2 = AngleFromPoint(endPt)

    End Sub

    ''' <summary>
    ''' For sweeps near or past a half turn the end tangents are close to parallel, so the point
    ''' comes from the two-corner split in FilletPoints; returnSecondArc picks the corner on the end
    ''' side.
    ''' </summary>
    Public Function FilletPoint(Optional returnSecondArc As Boolean = False) As clsPoint3d
        If IncludedAngle() > pi - myTol Then
            If Not returnSecondArc Then
                Return FilletPoints()(0)
            Else
                Return FilletPoints()(1)
            End If
        Else
            Return RealFilletPoint()
        End If

    End Function

    ''' <summary>
    ''' Corner where the start and end tangent lines meet, which is the vertex the arc rounds off;
    ''' each line runs one unit from its end point along the tangent.
    ''' </summary>
    Private Function RealFilletPoint() As clsPoint3d
        Dim a As clsPoint3d, t As clsPoint3d
        Dim l1 As clsLine3d, l2 As clsLine3d

        a = StartPoint()
        t = Tangent(Angle1)
        l1 = New clsLine3d(a.x, a.y, 0, a.x + t.x, a.y + t.y, 0)
        a = EndPoint()
        t = Tangent(Angle2)
        l2 = New clsLine3d(a.x, a.y, 0, a.x + t.x, a.y + t.y, 0)
        Return l1.Intersect(l2)

    End Function

    ''' <summary>
    ''' Up to 135° plus myTol, one corner is returned. A wider arc is split at MidAngle: the start
    ''' and mid tangents give one corner and the mid and end tangents give another, each added only
    ''' if the lines meet. Example: a 180° arc yields two corners, one for each 90° half.
    ''' </summary>
    Public Function FilletPoints() As List(Of clsPoint3d)
        Dim a As clsPoint3d, t As clsPoint3d
        Dim l1 As clsLine3d, l2 As clsLine3d
        Dim pts As New List(Of clsPoint3d)

        If IncludedAngleDegree() < 135 + myTol Then

            pts.Add(RealFilletPoint)

        Else
            a = StartPoint()
            t = Tangent(Angle1)
            l1 = New clsLine3d(a.x, a.y, 0, a.x + t.x, a.y + t.y, 0)
            a = MidPoint()
            t = Tangent(MidAngle())
            l2 = New clsLine3d(a.x, a.y, 0, a.x + t.x, a.y + t.y, 0)
            a = l1.Intersect(l2)
            If a IsNot Nothing Then
                pts.Add(a)
            End If

            a = EndPoint()
            t = Tangent(Angle2)
            l1 = New clsLine3d(a.x, a.y, 0, a.x + t.x, a.y + t.y, 0)
            a = l1.Intersect(l2)
            If a IsNot Nothing Then
                pts.Add(a)
            End If

        End If
        Return pts

    End Function

    Public Function FilletPoint3d(Optional returnSecondArc As Boolean = False) As clsPoint3d
        Return myPlane.ConvertPt(FilletPoint(returnSecondArc))

    End Function

    Public Function FilletPoints3d() As List(Of clsPoint3d)
        Dim l1 As New List(Of clsPoint3d)
        Dim l2 As List(Of clsPoint3d) = FilletPoints()
        For Each p1 As clsPoint3d In l2
            l1.Add(myPlane.ConvertPt(p1))
        Next
        Return l1

    End Function

    ''' <summary>
    ''' Distance from either end point to the tangent corner, Radius / tan((pi - sweep) / 2).
    ''' Example: Radius 10 and sweep pi/2 give 10 / tan(pi/4) = 10.
    ''' </summary>
    Public Function FilletLength() As Double
        Dim a As Double = pi - IncludedAngle()
        Return Math.Abs(Radius / Math.Tan(a / 2))

    End Function

    Public Function MidPoint() As clsPoint3d
        Return Point(MidAngle())

    End Function

    ''' <summary>
    ''' Unwraps Angle2 onto the travel side of Angle1 before averaging, so the result can exceed
    ''' 2·pi or fall below 0. Example: Direction 1 with 5.5 and 0.5 becomes 5.5 and 6.783, giving a
    ''' mid angle of 6.142.
    ''' </summary>
    Public Function MidAngle() As Double
        Dim a1 As Double = Angle1
        Dim a2 As Double = Angle2
        While Direction = 1 And a2 < a1
            a2 += 2 * pi
        End While
        While Direction = -1 And a2 > a1
            a2 -= 2 * pi
        End While
        Return (a1 + a2) / 2

    End Function

    ''' <summary>
    ''' Moves only the plane origin; the local centre and angles stay, so the 2D results are
    ''' unchanged and the 3D ones shift.
    ''' </summary>
    Public Overloads Sub Move(x As Double, y As Double, z As Double)
        myPlane.Origin.Move(x, y, z)

    End Sub

    ''' <summary>
    ''' Turns the whole frame, origin and all three axes, about Z, carrying the arc with it in 3D.
    ''' </summary>
    Public Sub RotateAboutZ(theta As Double)
        myPlane.Origin.RotateAboutZ(theta)
        myPlane.Xaxis.RotateAboutZ(theta)
        myPlane.Yaxis.RotateAboutZ(theta)
        myPlane.Zaxis.RotateAboutZ(theta)

    End Sub


    ''' <summary>
    ''' Rebuilds the frame so the old end becomes the start. The origin is the 3D centre, the normal
    ''' is flipped, and the x axis points from the end toward the centre, which puts the old end at
    ''' local angle pi for Angle1. Angle2 becomes the old start's angle after ConvertBack. Direction
    ''' is left as is, and the flipped normal supplies the reversal.
    ''' </summary>
    Public Overloads Sub Reverse()
        Dim s As clsPoint3d = StartPoint3d()
        Dim e As clsPoint3d = EndPoint3d()
        Dim c As clsPoint3d = Centre3d()
        Dim xAxis As clsPoint3d
        Dim yAxis As clsPoint3d
        Dim zAxis As clsPoint3d = myPlane.Zaxis.Copy
        zAxis.Scale(-1)
        xAxis = c - e
        xAxis.Normalise()
        yAxis = xAxis.Cross(zAxis)
        ' Picks the y-axis side that makes the frame right-handed about the flipped normal.
        If xAxis.Cross(yAxis).Dot(zAxis) < 0 Then
            yAxis.Scale(-1)
        End If
        yAxis.Normalise()
        myPlane = New clsPlane(c, xAxis, yAxis, zAxis)
        Centre = New clsPoint3d(0, 0, 0)
        myAngle1 = pi
        myAngle2 = pi / 2
        Dim p1 As clsPoint3d = myPlane.ConvertBack(s)
        myAngle2 = AngleFromPoint(p1)

    End Sub


    ''' <summary>
    ''' Samples the whole circle, not just the arc, starting at Angle1 in steps of 2·pi/numPoints,
    ''' then repeats the first point to close the loop. d is an angle, multiplied by Radius to give
    ''' an arc length. The myTol margin stops a sample from also landing on 2·pi. Example: numPoints
    ''' 4 gives five points.
    ''' </summary>
    Public Function CircleStrip(numPoints As Integer) As List(Of clsPoint3d)
        Dim pOut As clsPoint3d
        Dim aPoints As New List(Of clsPoint3d)
        Dim d As Double

        d = 0
        While d < 2 * pi - myTol

            pOut = myPlane.ConvertPt(DistanceAlongArc(d * Radius))
            aPoints.Add(pOut)

            d += 2 * pi / numPoints
        End While

        pOut = myPlane.ConvertPt(DistanceAlongArc(0))
        aPoints.Add(pOut)

        Return aPoints

    End Function


End Class
