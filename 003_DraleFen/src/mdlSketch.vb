' Builds 3D sketch centreline geometry from faces selected in the active document, and computes
' the same centre points for callers without drawing anything.
' ConvertSelectedFacesToSketchCentreline handles each selected face by its surface type. A
' cylinder becomes a fixed line between the centres of two of its circular edges, and these lines
' are chained end to end. A torus becomes a fixed arc on its spine circle. Any other face, or a
' cylinder without a usable pair of circles, is cut into cross-section isocurves, and the fitted
' arc centre of each one is joined either by a spline or, when myPipeUseArcs is set, by lines and
' arcs. GetSplinePointsAlongSweptSurface repeats that sampling for a single face and returns flat
' x,y,z lists, and GetSplinePointsAlongSweptSurfaces chains several faces' lists into one path.
' DoubleIntConv reinterprets a Double's bits as two Integers so that packed entries of
' Surface.Parameterization can be read.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Math

Module mdlSketch

    ''' <summary>
    ''' Selects the output for sampled faces. When False, the arc centres become one spline, or
    ''' loose sketch points if the spline cannot be made. When True, the centres are consumed front
    ''' to back as sketch points, lines and arcs chosen by clsStrip.
    ''' </summary>
    Public myPipeUseArcs As Boolean = False

    ''' <summary>
    ''' Processes the selected faces in selection order and draws into the active sketch, or into a
    ''' new 3D sketch if none is active. Every point is first mapped by the face's component
    ''' transform, so the geometry lands where the face appears in an assembly. Cylinder lines
    ''' persist in myEdges across faces, so a later cylinder's line is oriented and related to the
    ''' previous one. The isocurve lists, by contrast, are cleared per face.
    ''' </summary>
    Sub ConvertSelectedFacesToSketchCentreline()

        Dim myNumPtsU As Integer
        Dim myNumPtsV As Integer
        Dim myClosedU As Integer
        Dim myClosedV As Integer
        Dim myNumRadii As Integer
        Dim myRad As Double
        Dim mySketchRel As Boolean
        Dim myEndPtStatus As Boolean
        Dim myFaces As New List(Of Face2)
        Dim mySWSurf As Surface
        Dim mySelMgr As SelectionMgr
        Dim myData As Object
        Dim myData2 As Object
        Dim myData3 As Object
        Dim myData4 As Object
        Dim myData5 As Object
        Dim myData6 As Object

        Dim myColParams(3) As Double
        Dim myUorV As Double
        Dim myUorVStart As Double
        Dim myUorVEnd As Double
        Dim myPtX As Double
        Dim myPtY As Double
        Dim myPtZ As Double

        Dim myUorVSplit As Double
        Dim myUorVStep As Double
        Dim myCSplit As Double
        Dim i As Integer
        Dim m As Integer
        Dim myDist1 As Double
        Dim myDist2 As Double
        Dim myDist As Double
        Dim myArr(1) As Double
        Dim myRadii As Object = Nothing
        Dim myLocations As Object = Nothing
        Dim myParams As Object = Nothing
        Dim myCurve As Curve
        Dim myCurves As New List(Of Curve)
        Dim myModeler As Modeler
        Dim myBool1 As Boolean
        Dim myBool2 As Boolean
        Dim xValList As New List(Of Double)
        Dim yValList As New List(Of Double)
        Dim zValList As New List(Of Double)
        Dim myVX As Double
        Dim myVY As Double
        Dim myVZ As Double
        Dim myIsosCurves As New List(Of Double)
        Dim myIsos2DPts As New List(Of clsPoint3d)
        Dim mySketch As Sketch
        Dim swSketchMgr As SketchManager
        Dim myLastIsoV As Boolean
        Dim mySketchSeg As SketchSegment
        Dim myRelPoints As Object()
        Dim mySketchRelMgr As SketchRelationManager
        Dim myFaceCount As Integer
        Dim myFace As Face2
        Dim myEdge As Edge
        Dim myEdges As New List(Of SketchSegment)
        Dim mySketchLine As SketchLine
        Dim myPrevLine As SketchLine
        Dim myEndPt As SketchPoint
        Dim myStartPt As SketchPoint
        Dim myPrevSketchSeg As SketchSegment
        Dim myPrevPt As SketchPoint
        Dim myPt As clsPoint3d
        Dim myTorusCentre As clsPoint3d
        Dim myTorusAxis As clsPoint3d
        Dim myArcStart As clsPoint3d
        Dim myVect1 As clsPoint3d
        Dim myArcEnd As clsPoint3d
        Dim myVect2 As clsPoint3d
        Dim myLoops As Loop2
        Dim myCoed As CoEdge
        ' Initial 200 is always replaced from the measured length before any sampling happens.
        Dim myNumPts As Integer = 200
        Dim myComp As Component2
        Dim myTran As MathTransform
        Dim myMathPt As MathPoint
        Dim myArrayData(2) As Double
        Dim myTrans As New List(Of MathTransform)
        Dim myApproxLength As Double
        Dim myEnd1 As Object
        Dim myEnd2 As Object
        Dim myIsoStart As Double
        Dim myIsoEnd As Double
        Dim myIsClosed As Boolean
        Dim myIsPeriodic As Boolean
        Dim myPoints As New List(Of clsPoint3d)
        Dim myMinRadU As Double
        Dim myMaxRadU As Double
        Dim myMinRadV As Double
        Dim myMaxRadV As Double
        Dim myMinLenU As Double
        Dim myMaxLenU As Double
        Dim myMinLenV As Double
        Dim myMaxLenV As Double
        Dim myLastIso As Boolean = False
        ' SolidWorks math-transform layout: indices 0-8 form a 3x3 rotation (identity here), 9-11
        ' are the translation (zero), 12 is the scale (1) and 13-15 are unused. The result is the
        ' identity transform used for faces in parts and for faces with no owning component.
        Dim myPTArray(15) As Double
        myPTArray(0) = 1
        myPTArray(1) = 0
        myPTArray(2) = 0
        myPTArray(3) = 0
        myPTArray(4) = 1
        myPTArray(5) = 0
        myPTArray(6) = 0
        myPTArray(7) = 0
        myPTArray(8) = 1
        myPTArray(9) = 0
        myPTArray(10) = 0
        myPTArray(11) = 0
        myPTArray(12) = 1
        myPTArray(13) = 0
        myPTArray(14) = 0
        myPTArray(15) = 0
        Dim myTransform As Object = myPTArray
        ' Every later call goes through Part, so the sketch is created in whatever document is
        ' active at this moment.
        Part = swApp.ActiveDoc
        myModeler = swApp.GetModeler
        mySelMgr = Part.SelectionManager
        ' A mark of -1 counts and fetches selections regardless of their mark. Selection indices
        ' run from 1 to the count, not from 0.
        Dim mySelCount As Integer = mySelMgr.GetSelectedObjectCount2(-1)
        ' Only face selections are kept, and each gets its transform appended at the same time.
        ' This keeps myFaces(k) and myTrans(k) paired, which the per-face loop relies on when it
        ' indexes myTrans with myFaceCount.
        For i = 1 To mySelCount
            If mySelMgr.GetSelectedObjectType3(i, -1) = swSelectType_e.swSelFACES Then
                myFaces.Add(mySelMgr.GetSelectedObject6(i, -1))
                ' A fresh identity transform is made per face, so a part face, or an assembly face
                ' without a component, never shares a transform object with another entry.
                myTran = myMathUtil.CreateTransform(myTransform)
                ' In an assembly, face geometry comes back in the component's own coordinates, and
                ' Transform2 maps it into assembly space. When no component is returned, the
                ' identity is kept.
                If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                    myComp = mySelMgr.GetSelectedObjectsComponent4(i, -1)
                    If Not myComp Is Nothing Then
                        myTran = myComp.Transform2
                    End If
                End If
                myTrans.Add(myTran)
            End If
        Next i
        ' The faces are already captured in myFaces, so clearing the selection here loses nothing.
        ' The new 3D sketch then starts with an empty selection.
        mySketch = Part.GetActiveSketch2
        If mySketch Is Nothing Then
            Part.ClearSelection2(True)
            Part.Insert3DSketch2(False)
            Part.ClearSelection2(True)
            mySketch = Part.GetActiveSketch2
        End If
        swSketchMgr = Part.SketchManager
        ' Used only to add a relation between consecutive cylinder axis lines.
        mySketchRelMgr = mySketch.RelationManager

        ' Dispatch per face. A cylinder tries the edge-centre line, and falls through to
        ' myRemember if no line results. A torus draws an arc, or is skipped if it does not have
        ' exactly two loops. Every other surface goes straight to the isocurve sampling.
        For myFaceCount = 0 To myFaces.Count - 1
            myFace = myFaces.Item(myFaceCount)
            mySWSurf = myFace.GetSurface
            If mySWSurf.IsCylinder Then
                myData = mySWSurf.CylinderParams
                myData2 = myFace.GetEdges
                If Not myData2 Is Nothing Then
                    ' UBound of at least 1 means the face has two or more edges, the minimum for a
                    ' pair.
                    If UBound(myData2) >= 1 Then
                        ' Reset per face. It turns True once a line is drawn, which ends both edge
                        ' loops and skips the fallback sampling.
                        myEndPtStatus = False
                        For i = 0 To UBound(myData2) - 1
                            myEdge = myData2(i)
                            myCurve = myEdge.GetCurve
                            If myCurve.IsCircle Then
                                myData3 = myCurve.CircleParams
                                For m = i + 1 To UBound(myData2)
                                    myEdge = myData2(m)
                                    myCurve = myEdge.GetCurve
                                    If myCurve.IsCircle Then
                                        myData4 = myCurve.CircleParams
                                        myDist = Sqrt((myData3(0) - myData4(0)) ^ 2 + (myData3(1) - myData4(1)) ^ 2 + (myData3(2) - myData4(2)) ^ 2)
                                        ' The first circle's centre is copied into the shared
                                        ' buffer and mapped through this face's transform. myData5
                                        ' then holds the transformed coordinates read back from
                                        ' ArrayData.
                                        myArrayData(0) = myData3(0)
                                        myArrayData(1) = myData3(1)
                                        myArrayData(2) = myData3(2)
                                        myData5 = myArrayData
                                        myMathPt = myMathUtil.CreatePoint(myData5)
                                        myMathPt = myMathPt.MultiplyTransform(myTrans(myFaceCount))
                                        myData5 = myMathPt.ArrayData
                                        myArrayData(0) = myData4(0)
                                        myArrayData(1) = myData4(1)
                                        myArrayData(2) = myData4(2)
                                        myData6 = myArrayData
                                        myMathPt = myMathUtil.CreatePoint(myData6)
                                        myMathPt = myMathPt.MultiplyTransform(myTrans(myFaceCount))
                                        myData6 = myMathPt.ArrayData
                                        ' The SolidWorks API works in metres, so centres closer
                                        ' than 0.0001 (0.1 mm) count as the same point. Continue
                                        ' For tries the next partner edge m rather than drawing a
                                        ' zero-length line.
                                        If Sqrt((myData5(0) - myData6(0)) ^ 2 + (myData5(1) - myData6(1)) ^ 2 + (myData5(2) - myData6(2)) ^ 2) < 0.0001 Then
                                            Continue For
                                        End If
                                        ' With AddToDB on, the line is written straight to the
                                        ' sketch without snapping or inferred relations to nearby
                                        ' geometry. It is switched off immediately afterwards so
                                        ' that later interactive sketching behaves normally.
                                        Part.SetAddToDB(True)
                                        mySketchSeg = swSketchMgr.CreateLine(myData5(0), myData5(1), myData5(2), myData6(0), myData6(1), myData6(2))
                                        Part.SetAddToDB(False)
                                        ' The new line is selected alone and given a fixed
                                        ' constraint, so its position cannot drift when the
                                        ' relations added below are solved.
                                        If Not mySketchSeg Is Nothing Then mySketchRel = mySketchSeg.Select4(False, Nothing)
                                        If mySketchRel Then Part.SketchAddConstraints("sgFIXED")
                                        ' When earlier cylinder lines exist, the new line is
                                        ' oriented so that the previous line's end leads into its
                                        ' start, keeping the chain running one way.
                                        If myEdges.Count > 0 Then
                                            mySketchLine = mySketchSeg
                                            myPrevLine = myEdges.Item(myEdges.Count - 1)
                                            myStartPt = mySketchLine.GetStartPoint2
                                            ' Only when the second line is added can the first
                                            ' line still be flipped. If the new line's start is
                                            ' nearer the first line's start than its end, the
                                            ' first line is deleted and redrawn reversed, and
                                            ' myEdges(0) and myPrevLine are replaced. Example:
                                            ' first (0,0,0)-(0,0,0.05), new start (0,0,-0.03):
                                            ' distances 0.03 and 0.08, so the first becomes
                                            ' (0,0,0.05)-(0,0,0).
                                            If myEdges.Count = 1 Then
                                                myPrevPt = myPrevLine.GetStartPoint2
                                                myPtX = myPrevPt.X
                                                myPtY = myPrevPt.Y
                                                myPtZ = myPrevPt.Z
                                                myEndPt = myPrevLine.GetEndPoint2
                                                myVX = myEndPt.X
                                                myVY = myEndPt.Y
                                                myVZ = myEndPt.Z
                                                myDist1 = Sqrt((myPtX - myStartPt.X) ^ 2 + (myPtY - myStartPt.Y) ^ 2 + (myPtZ - myStartPt.Z) ^ 2)
                                                myDist2 = Sqrt((myVX - myStartPt.X) ^ 2 + (myVY - myStartPt.Y) ^ 2 + (myVZ - myStartPt.Z) ^ 2)
                                                If myDist1 < myDist2 Then
                                                    myPrevSketchSeg = myEdges(0)
                                                    myPrevSketchSeg.Select4(False, Nothing)
                                                    Part.Extension.DeleteSelection2(0)
                                                    Part.SetAddToDB(True)
                                                    myPrevSketchSeg = swSketchMgr.CreateLine(myVX, myVY, myVZ, myPtX, myPtY, myPtZ)
                                                    Part.SetAddToDB(False)
                                                    myEdges.Item(0) = myPrevSketchSeg
                                                    myPrevLine = myPrevSketchSeg
                                                    If Not myPrevSketchSeg Is Nothing Then mySketchRel = myPrevSketchSeg.Select4(False, Nothing)
                                                    If mySketchRel Then Part.SketchAddConstraints("sgFIXED")
                                                End If
                                            End If
                                            ' Endpoints are read again because myPrevLine may have
                                            ' just been replaced. If the new line's end is nearer
                                            ' the previous end than its start, the new line is
                                            ' redrawn reversed. Example: previous end (0,0,0), new
                                            ' line (0,0,-0.08)-(0,0,-0.03): 0.08 > 0.03, so it is
                                            ' redrawn as (0,0,-0.03)-(0,0,-0.08).
                                            myStartPt = mySketchLine.GetStartPoint2
                                            myPtX = myStartPt.X
                                            myPtY = myStartPt.Y
                                            myPtZ = myStartPt.Z
                                            myEndPt = mySketchLine.GetEndPoint2
                                            myVX = myEndPt.X
                                            myVY = myEndPt.Y
                                            myVZ = myEndPt.Z
                                            myPrevPt = myPrevLine.GetEndPoint2
                                            myDist1 = Sqrt((myPtX - myPrevPt.X) ^ 2 + (myPtY - myPrevPt.Y) ^ 2 + (myPtZ - myPrevPt.Z) ^ 2)
                                            myDist2 = Sqrt((myVX - myPrevPt.X) ^ 2 + (myVY - myPrevPt.Y) ^ 2 + (myVZ - myPrevPt.Z) ^ 2)
                                            If myDist1 > myDist2 Then
                                                mySketchSeg.Select4(False, Nothing)
                                                Part.Extension.DeleteSelection2(0)
                                                Part.SetAddToDB(True)
                                                mySketchSeg = swSketchMgr.CreateLine(myVX, myVY, myVZ, myPtX, myPtY, myPtZ)
                                                Part.SetAddToDB(False)
                                                If Not mySketchSeg Is Nothing Then mySketchRel = mySketchSeg.Select4(False, Nothing)
                                                If mySketchRel Then Part.SketchAddConstraints("sgFIXED")
                                            Else
                                                ' On the second line with no flip needed, the
                                                ' segment is still deleted and recreated with the
                                                ' same endpoints and fixed again.
                                                If myEdges.Count = 1 Then
                                                    mySketchSeg.Select4(False, Nothing)
                                                    Part.Extension.DeleteSelection2(0)
                                                    Part.SetAddToDB(True)
                                                    mySketchSeg = swSketchMgr.CreateLine(myPtX, myPtY, myPtZ, myVX, myVY, myVZ)
                                                    Part.SetAddToDB(False)
                                                    If Not mySketchSeg Is Nothing Then mySketchRel = mySketchSeg.Select4(False, Nothing)
                                                    If mySketchRel Then Part.SketchAddConstraints("sgFIXED")
                                                End If
                                            End If
                                            ' The start point is fetched again from mySketchSeg
                                            ' because the segment may have been deleted and
                                            ' recreated above, which makes the earlier point
                                            ' object stale.
                                            Part.ClearSelection2(True)
                                            mySketchLine = mySketchSeg
                                            myStartPt = mySketchLine.GetStartPoint2
                                            ' myPrevPt holds the previous line's end point
                                            ' here. Relation code 42 is added between it and the
                                            ' new line's start.
                                            myRelPoints = {myPrevPt, myStartPt}
                                            mySketchRelMgr.AddRelation(myRelPoints, 42)
                                        End If
                                        ' The line is recorded so the next cylinder face chains to
                                        ' it. Exit For leaves the partner loop, and the check
                                        ' after it leaves the edge loop, so each cylinder face
                                        ' contributes at most one line.
                                        mySketchLine = mySketchSeg
                                        myEdges.Add(mySketchSeg)
                                        myEndPtStatus = True
                                        Exit For
                                    End If
                                Next m
                                If myEndPtStatus Then Exit For
                            End If
                        Next i
                    End If
                End If
                ' A cylinder that produced no line, for example one whose circles share a centre,
                ' is handled like a general surface. Otherwise control moves to the next face.
                If Not myEndPtStatus Then GoTo myRemember
                Continue For
            ElseIf mySWSurf.IsTorus Then
                myData = myFace.GetLoops
                If myData Is Nothing Then
                    Continue For
                End If
                If UBound(myData) <> 1 Then
                    Continue For
                End If
                myLoops = myData(0)
                myCoed = myLoops.GetFirstCoEdge
                myData2 = myCoed.GetCurveParams
                myArcStart = New clsPoint3d(myData2(0), myData2(1), myData2(2))
                myLoops = myData(1)
                myCoed = myLoops.GetFirstCoEdge
                myData2 = myCoed.GetCurveParams
                myArcEnd = New clsPoint3d(myData2(0), myData2(1), myData2(2))
                ' TorusParams supplies the centre (0-2), the axis direction (3-5) and the major
                ' radius (6). The arc is drawn on the circle of major radius around the axis.
                myData = mySWSurf.TorusParams
                myTorusCentre = New clsPoint3d(myData(0), myData(1), myData(2))
                myTorusAxis = New clsPoint3d(myData(3), myData(4), myData(5))
                myTorusAxis.Normalise()
                myRad = myData(6)
                ' Each boundary point is moved along the axis by the dot product of (centre -
                ' point) with the unit axis, which puts it in the plane through the centre. Its
                ' offset from the centre is then rescaled to the major radius. Example: centre
                ' origin, axis Z, radius 0.1, point (0.12,0,0.02): the dot product is -0.02,
                ' giving (0.12,0,0), and rescaling gives (0.1,0,0).
                myVect1 = myTorusCentre - myArcStart
                myDist = myTorusAxis.Dot(myVect1)
                myArcStart += myTorusAxis * myDist
                myVect2 = myTorusCentre - myArcEnd
                myDist = myTorusAxis.Dot(myVect2)
                myArcEnd += myTorusAxis * myDist
                myArcStart -= myTorusCentre
                myArcStart.Length = myRad
                myArcStart += myTorusCentre
                myArcEnd -= myTorusCentre
                myArcEnd.Length = myRad
                myArcEnd += myTorusCentre
                ' Centre, start and end are each mapped through the face's transform before
                ' CreateArc. The last argument 1 selects one winding direction from start to end.
                myArrayData(0) = myTorusCentre.x
                myArrayData(1) = myTorusCentre.y
                myArrayData(2) = myTorusCentre.z
                myData2 = myArrayData
                myMathPt = myMathUtil.CreatePoint(myData2)
                myMathPt = myMathPt.MultiplyTransform(myTrans(myFaceCount))
                myData2 = myMathPt.ArrayData
                myArrayData(0) = myArcStart.x
                myArrayData(1) = myArcStart.y
                myArrayData(2) = myArcStart.z
                myData3 = myArrayData
                myMathPt = myMathUtil.CreatePoint(myData3)
                myMathPt = myMathPt.MultiplyTransform(myTrans(myFaceCount))
                myData3 = myMathPt.ArrayData
                myArrayData(0) = myArcEnd.x
                myArrayData(1) = myArcEnd.y
                myArrayData(2) = myArcEnd.z
                myData4 = myArrayData
                myMathPt = myMathUtil.CreatePoint(myData4)
                myMathPt = myMathPt.MultiplyTransform(myTrans(myFaceCount))
                myData4 = myMathPt.ArrayData
                Part.SetAddToDB(True)
                mySketchSeg = swSketchMgr.CreateArc(myData2(0), myData2(1), myData2(2), myData3(0), myData3(1), myData3(2), myData4(0), myData4(1), myData4(2), 1)
                Part.SetAddToDB(False)
                If Not mySketchSeg Is Nothing Then mySketchRel = mySketchSeg.Select4(False, Nothing)
                If mySketchRel Then Part.SketchAddConstraints("sgFIXED")
                Part.ClearSelection2(True)
                Continue For
            End If
' General path, reached for every surface that is neither a cylinder nor a torus, and for
' cylinders without a usable circle pair. It picks a sweep direction, samples cross-section
' isocurves along it and fits a centre to each.
myRemember:
            ' Entries 4 and 5 of the parameterization array are Doubles that each pack two
            ' Integers, unpacked through DoubleIntConv. GetUVBounds returns uMin, uMax, vMin, vMax
            ' at indices 0-3.
            myData = mySWSurf.Parameterization
            myData3 = myFace.GetUVBounds
            DoubleIntConv.Unpack(myData(4), myNumPtsU, myNumPtsV)
            DoubleIntConv.Unpack(myData(5), myClosedU, myClosedV)

            myIsosCurves.Clear()
            myIsos2DPts.Clear()
            myLastIso = False
            ' When either unpacked U value equals 13701, the direction is fixed without measuring
            ' curvature, and myLastIso enables wrap-around of parameters past 2π. If both equal
            ' 13701 and the V bounds are 0 and 2π, myNumPtsU becomes 13702, which sends control to
            ' the branch that sweeps through U.
            If myNumPtsU = 13701 Or myClosedU = 13701 Then
                myLastIso = True
                If myNumPtsU = 13701 And myClosedU = 13701 Then
                    If IsSameDbl(myData3(2), 0, 0) And IsSameDbl(myData3(3), 2 * pi, 0) Then
                        myNumPtsU = 13702
                    End If
                End If
                ' Sweep through V values. A flag-False iso at mid U is tried first, then at uMin,
                ' then at uMax, and is used only to measure how far the sweep travels.
                If myNumPtsU = 13701 Then
                    myUorVStart = myData3(2)
                    myUorVEnd = myData3(3)
                    If IsSameDbl(Abs(myUorVEnd - myUorVStart), 2 * pi, 0) Then
                        myUorVStart = myData3(2)
                        myUorVEnd = myData3(3)
                    End If
                    myLastIsoV = True
                    myUorV = (myData3(0) + myData3(1)) / 2
                    ' A mid value within myTol of 2π is wrapped back by 2π so that it stays inside
                    ' the periodic start range.
                    If myUorV > 2 * pi - myTol Then myUorV -= 2 * pi
                    myCurve = mySWSurf.MakeIsoCurve2(False, myUorV)
                    If myCurve Is Nothing Then
                        myUorV = myData3(0)
                        myCurve = mySWSurf.MakeIsoCurve2(False, myUorV)
                        If myCurve Is Nothing Then
                            myUorV = myData3(1)
                            myCurve = mySWSurf.MakeIsoCurve2(False, myUorV)
                        End If
                    End If
                    ' The surface points at the two V bounds are projected onto the measuring
                    ' curve, and the curve is trimmed between them. Its length therefore covers
                    ' only this face's extent. If no curve could be made, the straight chord
                    ' between the two points is used.
                    myEnd1 = mySWSurf.Evaluate(myUorV, myData3(2), 0, 0)
                    myEnd2 = mySWSurf.Evaluate(myUorV, myData3(3), 0, 0)
                Else
                    myUorVStart = myData3(0)
                    myUorVEnd = myData3(1)
                    myLastIsoV = False
                    myUorV = (myData3(2) + myData3(3)) / 2
                    myCurve = mySWSurf.MakeIsoCurve2(True, myUorV)
                    If myCurve Is Nothing Then
                        myUorV = myData3(2)
                        myCurve = mySWSurf.MakeIsoCurve2(True, myUorV)
                        If myCurve Is Nothing Then
                            myUorV = myData3(3)
                            myCurve = mySWSurf.MakeIsoCurve2(True, myUorV)
                        End If
                    End If
                    myEnd1 = mySWSurf.Evaluate(myData3(0), myUorV, 0, 0)
                    myEnd2 = mySWSurf.Evaluate(myData3(1), myUorV, 0, 0)
                End If
                If Not myCurve Is Nothing Then
                    myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                    myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                    myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myApproxLength = myCurve.GetLength3(myIsoStart, myIsoEnd)
                Else
                    myApproxLength = Sqrt((myEnd1(0) - myEnd2(0)) ^ 2 + (myEnd1(1) - myEnd2(1)) ^ 2 + (myEnd1(2) - myEnd2(2)) ^ 2)
                End If
            Else
                ' Otherwise each of the four boundary isos, taken myTol inside its bound, gives a
                ' curvature and a trimmed length. The family with the larger curvature is treated
                ' as the cross-sections. A block that throws shows the exception text and leaves
                ' its two values at 0.
                myMinRadU = 0
                myMaxRadU = 0
                myMinRadV = 0
                myMaxRadV = 0
                myMinLenU = 0
                myMaxLenU = 0
                myMinLenV = 0
                myMaxLenV = 0
                Try
                    ' Evaluate2 with order 2 returns the point, the first derivative and the
                    ' second derivative, so indices 6-8 hold the second derivative, whose
                    ' magnitude is stored. If FindMinimumRadius succeeds and both values are
                    ' non-zero, the value is replaced by 1 / smallest radius.
                    myCurve = mySWSurf.MakeIsoCurve2(False, myData3(0) + myTol)
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myArr(0) = myIsoStart
                    myArr(1) = myIsoEnd
                    mySketchRel = myCurve.FindMinimumRadius(myArr, myNumRadii, myRadii, myLocations, myParams)
                    myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                    If UBound(myData2) >= 8 Then myMinRadU = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                    If mySketchRel And myRadii IsNot Nothing AndAlso (Not IsSameDbl(myMinRadU, 0, 0) AndAlso Not IsSameDbl(myRadii(0), 0, 0)) Then myMinRadU = 1 / myRadii(0)
                    myEnd1 = mySWSurf.Evaluate(myData3(0), myData3(2), 0, 0)
                    myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                    myEnd2 = mySWSurf.Evaluate(myData3(0), myData3(3), 0, 0)
                    myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                    myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myMinLenU = myCurve.GetLength3(myIsoStart, myIsoEnd)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try

                Try
                    myCurve = mySWSurf.MakeIsoCurve2(False, myData3(1) - myTol)
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myArr(0) = myIsoStart
                    myArr(1) = myIsoEnd
                    mySketchRel = myCurve.FindMinimumRadius(myArr, myNumRadii, myRadii, myLocations, myParams)
                    myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                    If UBound(myData2) >= 8 Then myMaxRadU = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                    If mySketchRel And myRadii IsNot Nothing AndAlso (Not IsSameDbl(myMaxRadU, 0, 0) AndAlso Not IsSameDbl(myRadii(0), 0, 0)) Then myMaxRadU = 1 / myRadii(0)
                    myEnd1 = mySWSurf.Evaluate(myData3(1), myData3(2), 0, 0)
                    myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                    myEnd2 = mySWSurf.Evaluate(myData3(1), myData3(3), 0, 0)
                    myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                    myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myMaxLenU = myCurve.GetLength3(myIsoStart, myIsoEnd)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try

                Try
                    myCurve = mySWSurf.MakeIsoCurve2(True, myData3(2) + myTol)
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myArr(0) = myIsoStart
                    myArr(1) = myIsoEnd
                    mySketchRel = myCurve.FindMinimumRadius(myArr, myNumRadii, myRadii, myLocations, myParams)
                    myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                    If UBound(myData2) >= 8 Then myMinRadV = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                    If mySketchRel And myRadii IsNot Nothing AndAlso (Not IsSameDbl(myMinRadV, 0, 0) AndAlso Not IsSameDbl(myRadii(0), 0, 0)) Then myMinRadV = 1 / myRadii(0)
                    myEnd1 = mySWSurf.Evaluate(myData3(0), myData3(2), 0, 0)
                    myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                    myEnd2 = mySWSurf.Evaluate(myData3(1), myData3(2), 0, 0)
                    myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                    myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myMinLenV = myCurve.GetLength3(myIsoStart, myIsoEnd)

                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try

                Try
                    myCurve = mySWSurf.MakeIsoCurve2(True, myData3(3) - myTol)
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myArr(0) = myIsoStart
                    myArr(1) = myIsoEnd
                    mySketchRel = myCurve.FindMinimumRadius(myArr, myNumRadii, myRadii, myLocations, myParams)
                    myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                    If UBound(myData2) >= 8 Then myMaxRadV = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                    If mySketchRel And myRadii IsNot Nothing AndAlso (Not IsSameDbl(myMaxRadV, 0, 0) AndAlso Not IsSameDbl(myRadii(0), 0, 0)) Then myMaxRadV = 1 / myRadii(0)
                    myEnd1 = mySWSurf.Evaluate(myData3(0), myData3(3), 0, 0)
                    myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                    myEnd2 = mySWSurf.Evaluate(myData3(1), myData3(3), 0, 0)
                    myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                    myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                    mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                    myMaxLenV = myCurve.GetLength3(myIsoStart, myIsoEnd)

                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try

                ' The names are reused here. myMinRadU becomes the larger U-side curvature and
                ' myMaxRadU the larger V-side curvature. myMinLenU becomes the longer U-side
                ' length and myMaxLenU the longer V-side length.
                myMinRadU = Math.Max(myMinRadU, myMaxRadU)
                myMaxRadU = Math.Max(myMinRadV, myMaxRadV)
                myMinLenU = Math.Max(myMinLenU, myMaxLenU)
                myMaxLenU = Math.Max(myMinLenV, myMaxLenV)
                ' The more curved family is swept, and the other family's length is the path
                ' length. Example: tube radius 0.01 (curvature 100) bent with curvature 2 along U:
                ' 100 > 2, so V values are stepped and the U-side length is used. A zero V-side
                ' length also forces this branch.
                If myMaxRadU > myMinRadU Or IsSameDbl(myMaxLenU, 0, 0) Then
                    myUorVStart = myData3(2)
                    myUorVEnd = myData3(3)
                    myLastIsoV = True
                    myApproxLength = myMinLenU
                Else
                    myUorVStart = myData3(0)
                    myUorVEnd = myData3(1)
                    myLastIsoV = False
                    myApproxLength = myMaxLenU
                End If
            End If
            ' Twenty sample steps per metre, with a floor of 20. The same count sets the steps
            ' along the path and the points along each cross-section. Example: length 0.5 gives
            ' 20, and length 3 gives 60.
            myNumPts = Math.Max(20, myApproxLength * 20)
            myUorVSplit = myUorVEnd - myUorVStart
            myCSplit = myUorVStart
            myUorVStep = myUorVSplit / myNumPts
            myCurves.Clear()
            ' Stepping back once lets the first increment land exactly on the start parameter.
            myCSplit -= myUorVStep
            ' myPtX and myPtY are reused as the start and end parameters, wrapped below 2π when
            ' myLastIso is set, so that a range crossing 2π can still be stepped.
            myPtX = myUorVStart
            myPtY = myUorVEnd
            If myLastIso And myPtX > 2 * pi - myTol Then myPtX -= 2 * pi
            If myLastIso And myPtY > 2 * pi - myTol Then myPtY -= 2 * pi
            ' Each step is wrapped, then snapped onto the start or end when within myTol. The exit
            ' tests handle a normal range and a wrapped one where the end is below the start.
            ' Example: start 5.5, end 7.0 → 0.717 after wrapping: the steps pass 2π, restart near
            ' 0 and stop once snapped to 0.717.
            Do
                myCSplit += myUorVStep
                If myLastIso And myCSplit > 2 * pi - myTol Then myCSplit -= 2 * pi
                If Abs(myCSplit - myPtX) < myTol Then myCSplit = myPtX
                If Abs(myCSplit - myPtY) < myTol Then myCSplit = myPtY
                If myUorVStep > 0 And (myPtY > myPtX And myCSplit > myPtY + myTol Or myPtX > myPtY And myCSplit < myPtX - myTol And myCSplit > myPtY + myTol) Then Exit Do
                If myUorVStep < 0 And (myPtY < myPtX And myCSplit < myPtY - myTol Or myPtX < myPtY And myCSplit > myPtX + myTol And myCSplit < myPtY - myTol) Then Exit Do
                ' Isocurves that cannot be made are skipped, so a face can yield fewer
                ' cross-sections than steps.
                myCurve = mySWSurf.MakeIsoCurve2(myLastIsoV, myCSplit)
                If Not myCurve Is Nothing Then
                    myCurves.Add(myCurve)
                End If
            Loop Until Abs(myCSplit - myPtY) < myTol
            ' Each cross-section is sampled across its own parameter range. The loop stops before
            ' evaluating the end value, which for a closed circle repeats the start. An arc is
            ' fitted through the first sample and those near one third and two thirds, and its
            ' centre becomes one path point.
            For i = 0 To myCurves.Count - 1
                myPoints.Clear()
                myCurve = myCurves.Item(i)
                myCurve.GetEndParams(myUorVStart, myUorVEnd, myBool1, myBool2)
                myUorVSplit = myUorVEnd - myUorVStart
                myCSplit = myUorVStart
                myUorVStep = myUorVSplit / myNumPts
                xValList.Clear()
                yValList.Clear()
                zValList.Clear()
                myCSplit -= myUorVStep
                Do
                    myCSplit += myUorVStep
                    If Abs(myCSplit - myUorVStart) < myTol Then myCSplit = myUorVStart
                    If Abs(myCSplit - myUorVEnd) < myTol Then
                        Exit Do
                    End If
                    myData = myCurve.Evaluate2(myCSplit, 0)
                    xValList.Add(myData(0))
                    yValList.Add(myData(1))
                    zValList.Add(myData(2))
                    myPoints.Add(New clsPoint3d(myData(0), myData(1), myData(2)))
                Loop Until Abs(myCSplit - myUorVEnd) < myTol
                Dim mp0 As clsPoint3d = myPoints(0)
                ' Count / 3 is a Double index that VB rounds when converting. Example: 20 samples
                ' give index 7 (6.67 rounded) and 2 * 7 = 14.
                Dim mp1 As clsPoint3d = myPoints(myPoints.Count / 3)
                Dim mp2 As clsPoint3d = myPoints(2 * CInt(myPoints.Count / 3))
                myPt = ArcThrough3Points(mp0, mp1, mp2, 0)
                myPtX = myPt.x
                myPtY = myPt.y
                myPtZ = myPt.z
                myArrayData(0) = myPtX
                myArrayData(1) = myPtY
                myArrayData(2) = myPtZ
                myData = myArrayData
                myMathPt = myMathUtil.CreatePoint(myData)
                ' The centre is mapped into assembly space and stored twice: as flat coordinates
                ' for CreateSpline2 and as a point for the fallback.
                myMathPt = myMathPt.MultiplyTransform(myTrans(myFaceCount))
                myData = myMathPt.ArrayData
                myIsosCurves.Add(myData(0))
                myIsosCurves.Add(myData(1))
                myIsosCurves.Add(myData(2))
                myIsos2DPts.Add(New clsPoint3d(myData(0), myData(1), myData(2)))
            Next i
            If Not myPipeUseArcs Then
                ' The spline runs through all centres in order and is not closed. If it cannot be
                ' made, each centre is drawn as a separate sketch point instead.
                mySketchSeg = swSketchMgr.CreateSpline2(myIsosCurves.ToArray, False)
                If mySketchSeg Is Nothing Then
                    For m = 0 To myIsos2DPts.Count - 1
                        swSketchMgr.CreatePoint(myIsos2DPts.Item(m).x, myIsos2DPts.Item(m).y, myIsos2DPts.Item(m).z)
                    Next m
                End If
            Else
                ' The flat coordinate list is rebuilt into points, three values per point, and any
                ' trailing one or two values are ignored. The list is then consumed from the front
                ' until it is empty.
                i = 0
                myIsos2DPts.Clear()
                Do
                    If i > myIsosCurves.Count - 3 Then Exit Do
                    myIsos2DPts.Add(New clsPoint3d(myIsosCurves(i), myIsosCurves(i + 1), myIsosCurves(i + 2)))
                    i += 3
                Loop
                Do While myIsos2DPts.Count > 0
                    ' One or two remaining points become a sketch point or a single line. Exactly
                    ' three become a line if clsStrip judges them collinear, or otherwise an arc
                    ' through their fitted centre from the first point to the third.
                    If myIsos2DPts.Count = 1 Then
                        swSketchMgr.AddToDB = True
                        swSketchMgr.CreatePoint(myIsos2DPts(0).x, myIsos2DPts(0).y, myIsos2DPts(0).z)
                        swSketchMgr.AddToDB = False
                        myIsos2DPts.Clear()
                    ElseIf myIsos2DPts.Count = 2 Then
                        swSketchMgr.AddToDB = True
                        swSketchMgr.CreateLine(myIsos2DPts(0).x, myIsos2DPts(0).y, myIsos2DPts(0).z, myIsos2DPts(1).x, myIsos2DPts(1).y, myIsos2DPts(1).z)
                        swSketchMgr.AddToDB = False
                        myIsos2DPts.Clear()
                    Else
                        Dim myStrip As clsStrip
                        If myIsos2DPts.Count = 3 Then
                            myStrip = New clsStrip(myIsos2DPts)
                            If myStrip.IsLine Then
                                swSketchMgr.AddToDB = True
                                swSketchMgr.CreateLine(myIsos2DPts(0).x, myIsos2DPts(0).y, myIsos2DPts(0).z, myIsos2DPts(2).x, myIsos2DPts(2).y, myIsos2DPts(2).z)
                                swSketchMgr.AddToDB = False
                            Else
                                myPt = ArcThrough3Points(myIsos2DPts(0), myIsos2DPts(1), myIsos2DPts(2), myRad)
                                Part.SetAddToDB(True)
                                mySketchSeg = swSketchMgr.CreateArc(myPt.x, myPt.y, myPt.z, myIsos2DPts(0).x, myIsos2DPts(0).y, myIsos2DPts(0).z, myIsos2DPts(2).x, myIsos2DPts(2).y, myIsos2DPts(2).z, 1)
                                Part.SetAddToDB(False)
                            End If
                            myIsos2DPts.Clear()
                        Else
                            ' For more than three points, a strip over the first three decides
                            ' whether a line or an arc is grown. The full strip is then truncated
                            ' to the run that still fits.
                            myStrip = New clsStrip(myIsos2DPts, 3)
                            If myStrip.IsLine Then
                                myStrip = New clsStrip(myIsos2DPts)
                                myStrip.TruncateToLine()
                                swSketchMgr.AddToDB = True
                                swSketchMgr.CreateLine(myStrip(0).x, myStrip(0).y, myStrip(0).z,
                                                       myStrip(myStrip.Total).x, myIsos2DPts(myStrip.Total).y, myIsos2DPts(myStrip.Total).z)
                                swSketchMgr.AddToDB = False
                                If myStrip.Count = myIsos2DPts.Count Then
                                    myIsos2DPts.Clear()
                                Else
                                    ' Removing Count - 1 points keeps the strip's last point at
                                    ' the front, so the next segment starts where this one ended.
                                    ' Example: 10 points and a strip truncated to 4 leave 7, led
                                    ' by the former fourth point.
                                    myIsos2DPts.RemoveRange(0, myStrip.Count - 1)
                                End If
                            Else
                                myStrip = New clsStrip(myIsos2DPts)
                                myStrip.TruncateToArc()
                                myPt = myStrip.ArcCentre
                                swSketchMgr.AddToDB = True
                                mySketchSeg = swSketchMgr.CreateArc(myPt.x, myPt.y, myPt.z, myStrip(0).x, myStrip(0).y, myStrip(0).z, myStrip(myStrip.Total).x, myIsos2DPts(myStrip.Total).y, myIsos2DPts(myStrip.Total).z, 1)
                                swSketchMgr.AddToDB = False
                                If myStrip.Count = myIsos2DPts.Count Then
                                    myIsos2DPts.Clear()
                                Else
                                    myIsos2DPts.RemoveRange(0, myStrip.Count - 1)
                                End If
                            End If
                        End If
                    End If
                Loop
            End If
            ' The view is redrawn after each face so that progress is visible while many faces are
            ' processed.
            Part.GraphicsRedraw2()
        Next myFaceCount
    End Sub

    ''' <summary>
    ''' Computes the centre points of each face, then orders them into one continuous path. The path
    ''' starts at the face end farthest from every other face's ends, and nearest endpoints are then
    ''' appended greedily, reversing faces as needed. The returned flat x,y,z list follows that
    ''' order, and myTotalLength sums the faces' measured lengths.
    ''' </summary>
    Function GetSplinePointsAlongSweptSurfaces(ByVal myFaces As List(Of Face2), ByVal myTran As List(Of MathTransform), Optional ByRef myTotalLength As Double = 0) As List(Of Double)

        Dim myPtsLists As New List(Of List(Of clsPoint3d))
        Dim myPtsArray As New List(Of List(Of clsPoint3d))
        Dim i As Integer
        Dim j As Integer
        Dim myFCount As Integer
        Dim myPts As List(Of Double)
        Dim myPt1 As clsPoint3d
        Dim myPt2 As clsPoint3d
        Dim myPt3 As clsPoint3d
        Dim myPt4 As clsPoint3d
        Dim myDist As Double
        Dim myDist1 As Double
        Dim myDist2 As Double
        Dim myMinDist As Double
        Dim myOrientationAtEndOfFace As Boolean
        Dim myChainPoints As New List(Of clsPoint3d)
        Dim myLength As Double
        ' Reset because the argument is ByRef and the lengths are accumulated into it.
        myTotalLength = 0
        For i = 0 To myFaces.Count - 1
            ' Each face's centres are computed with its own transform at full density. myFaces and
            ' myTran must therefore be the same length and index-aligned.
            myPts = GetSplinePointsAlongSweptSurface(myFaces(i), myTran(i), myLength, , , True)
            myPtsArray.Add(ConvertDoublesToPoints(myPts))
            myTotalLength += myLength
        Next i

        ' Finds the free end of the chain. For each face end, the distance to the nearest end of
        ' any other face is taken, and the largest such distance wins. Example: A runs 0→1 and B
        ' runs 1→2; A's start is 1 away and its end 0, so A is chosen and is not reversed. With
        ' one face, the distances stay at 100000 and that face is kept as it is.
        Dim myMaxDist As Double = 0
        myFCount = 0
        myOrientationAtEndOfFace = True
        For i = 0 To myPtsArray.Count - 1
            myPt1 = myPtsArray(i)(0)
            myPt2 = myPtsArray(i)(myPtsArray(i).Count - 1)
            myDist1 = 100000
            myDist2 = 100000
            For j = 0 To myPtsArray.Count - 1
                If j = i Then Continue For
                myPt3 = myPtsArray(j)(0)
                myPt4 = myPtsArray(j)(myPtsArray(j).Count - 1)
                myDist = Math.Min(myPt1.Dist(myPt3), myPt1.Dist(myPt4))
                If myDist < myDist1 Then myDist1 = myDist
                myDist = Math.Min(myPt2.Dist(myPt3), myPt2.Dist(myPt4))
                If myDist < myDist2 Then myDist2 = myDist
            Next j
            If myDist1 > myMaxDist Then
                myMaxDist = myDist1
                myOrientationAtEndOfFace = True
                myFCount = i
            End If
            If myDist2 > myMaxDist Then
                myMaxDist = myDist2
                myOrientationAtEndOfFace = False
                myFCount = i
            End If
        Next i
        ' Reversing when the free end is the last point makes the path begin at the free end.
        If Not myOrientationAtEndOfFace Then myPtsArray(myFCount).Reverse()
        myPtsLists.Add(myPtsArray(myFCount))
        myPtsArray.RemoveAt(myFCount)

        ' Greedy chaining: each remaining face is scored by the distance from the current path end
        ' to its first and last points. The closest end wins and decides whether that face is
        ' reversed. Example: path end P, a candidate starting 0.3 away and ending 0.01 away, so
        ' the candidate is reversed.
        Do While myPtsArray.Count > 0
            myMinDist = 1000000
            myFCount = 0
            myOrientationAtEndOfFace = True
            myPt1 = myPtsLists(myPtsLists.Count - 1)(myPtsLists(myPtsLists.Count - 1).Count - 1)
            For i = 0 To myPtsArray.Count - 1
                myPt2 = myPtsArray(i)(0)
                myPt3 = myPtsArray(i)(myPtsArray(i).Count - 1)
                myDist = myPt1.Dist(myPt2)
                If myDist < myMinDist Then
                    myMinDist = myDist
                    myOrientationAtEndOfFace = True
                    myFCount = i
                End If
                myDist = myPt1.Dist(myPt3)
                If myDist < myMinDist Then
                    myMinDist = myDist
                    myOrientationAtEndOfFace = False
                    myFCount = i
                End If
            Next i
            If Not myOrientationAtEndOfFace Then myPtsArray(myFCount).Reverse()
            ' When clsPoint3d equality reports that the joining point duplicates the path end, it
            ' is dropped so the path has no repeated point at the seam.
            If myPtsArray(myFCount)(0) = myPt1 Then myPtsArray(myFCount).RemoveAt(0)
            myPtsLists.Add(myPtsArray(myFCount))
            myPtsArray.RemoveAt(myFCount)
        Loop
        For i = 0 To myPtsLists.Count - 1
            myChainPoints.AddRange(myPtsLists(i).ToArray)
        Next i
        Return ConvertPointsToDoubles(myChainPoints)
    End Function


    ''' <summary>
    ''' Single-face counterpart of the sub's general path. It makes no sketch, returns the arc
    ''' centres as flat x,y,z transformed by myTran, and reports the path length in myLength.
    ''' Compared with the sub, boundary isos are taken exactly at the bounds, curvature comes only
    ''' from the second derivative, and step values are not wrapped. needPts False returns an empty
    ''' list after measuring only.
    ''' </summary>
    Function GetSplinePointsAlongSweptSurface(ByVal myFace As Face2,
                                              ByVal myTran As MathTransform,
                                              Optional ByRef myLength As Double = 0,
                                              Optional ByVal lowQuality As Boolean = False,
                                              Optional ByRef myDiameter As Double = 0,
                                              Optional ByVal needPts As Boolean = True) As List(Of Double)

        Dim mySWSurf As Surface
        Dim myData As Object
        Dim myData2 As Object
        Dim myData3 As Object
        Dim myColParams(3) As Double
        Dim myNumPtsU As Integer
        Dim myNumPtsV As Integer
        Dim myClosedU As Integer
        Dim myClosedV As Integer
        Dim myUorV As Double
        Dim myUorVStart As Double
        Dim myUorVEnd As Double
        Dim i As Integer
        Dim myCSplit As Double
        Dim myUorVSplit As Double
        Dim myUorVStep As Double
        Dim myCurve As Curve
        Dim myCurves As New List(Of Curve)
        Dim myBool1 As Boolean
        Dim myBool2 As Boolean
        Dim xValList As New List(Of Double)
        Dim yValList As New List(Of Double)
        Dim zValList As New List(Of Double)
        Dim myPtX As Double
        Dim myPtY As Double
        Dim myPtZ As Double
        Dim myIsosCurves As New List(Of Double)
        Dim myLastIsoV As Boolean
        Dim mySketchRel As Boolean
        Dim myMathPt As MathPoint
        Dim myArrayData(2) As Double
        Dim myTrans As New List(Of MathTransform)
        Dim myEnd1 As Object
        Dim myEnd2 As Object
        Dim myIsoStart As Double
        Dim myIsoEnd As Double
        Dim myIsClosed As Boolean
        Dim myIsPeriodic As Boolean
        Dim myNumPts As Integer = 200
        Dim myIsos2DPts As New List(Of clsPoint3d)
        Dim myPt As clsPoint3d

        Dim myMinRadU As Double
        Dim myMaxRadU As Double
        Dim myMinRadV As Double
        Dim myMaxRadV As Double
        Dim myMinLenU As Double
        Dim myMaxLenU As Double
        Dim myMinLenV As Double
        Dim myMaxLenV As Double

        mySWSurf = myFace.GetSurface
        myData = mySWSurf.Parameterization
        myData3 = myFace.GetUVBounds
        DoubleIntConv.Unpack(myData(4), myNumPtsU, myNumPtsV)
        DoubleIntConv.Unpack(myData(5), myClosedU, myClosedV)
        myIsosCurves.Clear()
        ' Same 13701 test as in the sub. Here the switch to 13702 happens whenever vMax equals
        ' vMin + 2π, whatever vMin is.
        If myNumPtsU = 13701 Or myClosedU = 13701 Then
            If myNumPtsU = 13701 And myClosedU = 13701 Then
                If IsSameDbl(myData3(2) + 2 * pi, myData3(3), 0) Then
                    myNumPtsU = 13702
                End If
            End If
            If myNumPtsU = 13701 Then
                myUorVStart = myData3(2)
                myUorVEnd = myData3(3)
                myLastIsoV = True
                myUorV = (myData3(0) + myData3(1)) / 2
                myCurve = mySWSurf.MakeIsoCurve2(False, myUorV)
                If myCurve Is Nothing Then
                    myUorV = myData3(0)
                    myCurve = mySWSurf.MakeIsoCurve2(False, myUorV)
                    If myCurve Is Nothing Then
                        myUorV = myData3(1)
                        myCurve = mySWSurf.MakeIsoCurve2(False, myUorV)
                    End If
                End If
                myEnd1 = mySWSurf.Evaluate(myUorV, myData3(2), 0, 0)
                myEnd2 = mySWSurf.Evaluate(myUorV, myData3(3), 0, 0)
            Else
                myUorVStart = myData3(0)
                myUorVEnd = myData3(1)
                myLastIsoV = False
                myUorV = (myData3(2) + myData3(3)) / 2
                myCurve = mySWSurf.MakeIsoCurve2(True, myUorV)
                If myCurve Is Nothing Then
                    myUorV = myData3(2)
                    myCurve = mySWSurf.MakeIsoCurve2(True, myUorV)
                    If myCurve Is Nothing Then
                        myUorV = myData3(3)
                        myCurve = mySWSurf.MakeIsoCurve2(True, myUorV)
                    End If
                End If
                myEnd1 = mySWSurf.Evaluate(myData3(0), myUorV, 0, 0)
                myEnd2 = mySWSurf.Evaluate(myData3(1), myUorV, 0, 0)
            End If
            If Not myCurve Is Nothing Then
                myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myLength = myCurve.GetLength3(myIsoStart, myIsoEnd)
            Else
                myLength = Sqrt((myEnd1(0) - myEnd2(0)) ^ 2 + (myEnd1(1) - myEnd2(1)) ^ 2 + (myEnd1(2) - myEnd2(2)) ^ 2)
            End If
        Else
            myMinRadU = 0
            myMaxRadU = 0
            myMinRadV = 0
            myMaxRadV = 0
            myMinLenU = 0
            myMaxLenU = 0
            myMinLenV = 0
            myMaxLenV = 0

            ' Each boundary iso lies exactly on its bound. An exception leaves that side's values
            ' at 0 and gives no message, so a failed side never wins the comparison.
            Try
                myCurve = mySWSurf.MakeIsoCurve2(False, myData3(0))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                If UBound(myData2) >= 8 Then myMinRadU = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                myEnd1 = mySWSurf.Evaluate(myData3(0), myData3(2), 0, 0)
                myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                myEnd2 = mySWSurf.Evaluate(myData3(0), myData3(3), 0, 0)
                myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myMinLenU = myCurve.GetLength3(myIsoStart, myIsoEnd)
            Catch ex As Exception
            End Try

            Try
                myCurve = mySWSurf.MakeIsoCurve2(False, myData3(1))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                If UBound(myData2) >= 8 Then myMaxRadU = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                myEnd1 = mySWSurf.Evaluate(myData3(1), myData3(2), 0, 0)
                myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                myEnd2 = mySWSurf.Evaluate(myData3(1), myData3(3), 0, 0)
                myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myMaxLenU = myCurve.GetLength3(myIsoStart, myIsoEnd)

            Catch ex As Exception
            End Try

            Try
                myCurve = mySWSurf.MakeIsoCurve2(True, myData3(2))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                If UBound(myData2) >= 8 Then myMinRadV = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                myEnd1 = mySWSurf.Evaluate(myData3(0), myData3(2), 0, 0)
                myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                myEnd2 = mySWSurf.Evaluate(myData3(1), myData3(2), 0, 0)
                myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myMinLenV = myCurve.GetLength3(myIsoStart, myIsoEnd)

            Catch ex As Exception
            End Try

            Try
                myCurve = mySWSurf.MakeIsoCurve2(True, myData3(3))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myData2 = myCurve.Evaluate2((myIsoStart + myIsoEnd) / 2, 2)
                If UBound(myData2) >= 8 Then myMaxRadV = Sqrt(myData2(6) ^ 2 + myData2(7) ^ 2 + myData2(8) ^ 2)
                myEnd1 = mySWSurf.Evaluate(myData3(0), myData3(3), 0, 0)
                myEnd1 = myCurve.GetClosestPointOn(myEnd1(0), myEnd1(1), myEnd1(2))
                myEnd2 = mySWSurf.Evaluate(myData3(1), myData3(3), 0, 0)
                myEnd2 = myCurve.GetClosestPointOn(myEnd2(0), myEnd2(1), myEnd2(2))
                myCurve = myCurve.CreateTrimmedCurve2(myEnd1(0), myEnd1(1), myEnd1(2), myEnd2(0), myEnd2(1), myEnd2(2))
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myMaxLenV = myCurve.GetLength3(myIsoStart, myIsoEnd)

            Catch ex As Exception
            End Try

            myMinRadU = Math.Max(myMinRadU, myMaxRadU)
            myMaxRadU = Math.Max(myMinRadV, myMaxRadV)
            ' When only the length is wanted, each family's two boundary lengths are averaged
            ' instead of maximised. Example: 0.4 and 0.6 give 0.5 rather than 0.6.
            If needPts Then
                myMinLenU = Math.Max(myMinLenU, myMaxLenU)
                myMaxLenU = Math.Max(myMinLenV, myMaxLenV)
            Else
                myMinLenU = (myMinLenU + myMaxLenU) / 2
                myMaxLenU = (myMinLenV + myMaxLenV) / 2
            End If
            If myMaxRadU > myMinRadU Or IsSameDbl(myMaxLenU, 0, 0) Then
                myUorVStart = myData3(2)
                myUorVEnd = myData3(3)
                myLastIsoV = True
                myLength = myMinLenU
            Else
                myUorVStart = myData3(0)
                myUorVEnd = myData3(1)
                myLastIsoV = False
                myLength = myMaxLenU
            End If
        End If
        ' Returns the still-empty list, so the caller receives myLength but no points, and
        ' myDiameter is left unchanged.
        If Not needPts Then
            Return myIsosCurves
        End If
        ' lowQuality halves the density to 10 steps per metre, keeping the floor of 20. Example:
        ' length 3 gives 30 instead of 60.
        myNumPts = Math.Max(20, myLength * 20)
        If lowQuality Then myNumPts = Math.Max(20, myLength * 10)

        myUorVSplit = myUorVEnd - myUorVStart
        myCSplit = myUorVStart
        myUorVStep = myUorVSplit / myNumPts
        myCurves.Clear()
        myCSplit -= myUorVStep
        ' Steps snap to the start and end within myTol, so the last cross-section lies exactly on
        ' the end bound. Continue Do still runs the Loop Until test, so a missing isocurve cannot
        ' skip the end check.
        Do
            myCSplit += myUorVStep
            If Abs(myCSplit - myUorVStart) < myTol Then myCSplit = myUorVStart
            If Abs(myCSplit - myUorVEnd) < myTol Then myCSplit = myUorVEnd
            myCurve = mySWSurf.MakeIsoCurve(myLastIsoV, myCSplit)
            If myCurve Is Nothing Then
                Continue Do
            End If
            myCurves.Add(myCurve)
            ' The diameter is set from the first cross-section obtained, as its length divided by
            ' π. Example: a circle 0.0314 long gives 0.01. A non-zero value passed in by the
            ' caller is kept.
            If IsSameDbl(myDiameter, 0, 0) Then
                mySketchRel = myCurve.GetEndParams(myIsoStart, myIsoEnd, myIsClosed, myIsPeriodic)
                myDiameter = myCurve.GetLength3(myIsoStart, myIsoEnd) / pi
            End If
        Loop Until Abs(myCSplit - myUorVEnd) < myTol
        ' Same centre fit as in the sub: samples run to just before the end parameter, an arc is
        ' fitted through the points at 0, one third and two thirds, and its centre is mapped by
        ' myTran.
        For i = 0 To myCurves.Count - 1
            myIsos2DPts.Clear()
            myCurve = myCurves.Item(i)
            myCurve.GetEndParams(myUorVStart, myUorVEnd, myBool1, myBool2)
            myUorVSplit = myUorVEnd - myUorVStart
            myCSplit = myUorVStart
            myUorVStep = myUorVSplit / myNumPts
            xValList.Clear()
            yValList.Clear()
            zValList.Clear()
            myCSplit -= myUorVStep
            Do
                myCSplit += myUorVStep
                If Abs(myCSplit - myUorVStart) < myTol Then myCSplit = myUorVStart
                If Abs(myCSplit - myUorVEnd) < myTol Then
                    Exit Do
                End If
                myData = myCurve.Evaluate2(myCSplit, 0)
                xValList.Add(myData(0))
                yValList.Add(myData(1))
                zValList.Add(myData(2))
                myIsos2DPts.Add(New clsPoint3d(myData(0), myData(1), myData(2)))
            Loop Until Abs(myCSplit - myUorVEnd) < myTol
            Dim mp0 As clsPoint3d = myIsos2DPts(0)
            Dim mp1 As clsPoint3d = myIsos2DPts(myIsos2DPts.Count / 3)
            Dim mp2 As clsPoint3d = myIsos2DPts(2 * CInt(myIsos2DPts.Count / 3))
            myPt = ArcThrough3Points(mp0, mp1, mp2, 0)
            myPtX = myPt.x
            myPtY = myPt.y
            myPtZ = myPt.z
            myArrayData(0) = myPtX
            myArrayData(1) = myPtY
            myArrayData(2) = myPtZ
            myData = myArrayData
            myMathPt = myMathUtil.CreatePoint(myData)
            myMathPt = myMathPt.MultiplyTransform(myTran)
            myData = myMathPt.ArrayData
            myIsosCurves.Add(myData(0))
            myIsosCurves.Add(myData(1))
            myIsosCurves.Add(myData(2))
        Next i
        Return myIsosCurves
    End Function
    ''' <summary>
    ''' Packs 65535 and 345 into a Double and unpacks them again into local variables. Nothing is
    ''' returned or stored outside the sub.
    ''' </summary>
    Sub UnpackInts()

        Dim myInt1 As Integer = 65535
        Dim myInt2 As Integer = 345
        Dim myDbl As Double
        DoubleIntConv.Pack(myInt1, myInt2, myDbl)
        Dim myOut1 As Integer
        Dim myOut2 As Integer
        DoubleIntConv.Unpack(myDbl, myOut1, myOut2)

    End Sub
    ''' <summary>
    ''' Groups a flat list into points, three values each. Trailing values that do not make a full
    ''' triple are ignored. Example: 7 values give 2 points.
    ''' </summary>
    Function ConvertDoublesToPoints(ByVal myPts As List(Of Double)) As List(Of clsPoint3d)

        Dim i As Integer
        Dim myPoints As New List(Of clsPoint3d)
        For i = 0 To myPts.Count - 3 Step 3
            myPoints.Add(New clsPoint3d(myPts(i), myPts(i + 1), myPts(i + 2)))
        Next i
        Return myPoints

    End Function
    ''' <summary>
    ''' Inverse of ConvertDoublesToPoints: writes x, y, z per point in list order.
    ''' </summary>
    Function ConvertPointsToDoubles(ByVal myPts As List(Of clsPoint3d)) As List(Of Double)

        Dim i As Integer
        Dim myPoints As New List(Of Double)
        For i = 0 To myPts.Count - 1
            myPoints.Add(myPts(i).x)
            myPoints.Add(myPts(i).y)
            myPoints.Add(myPts(i).z)
        Next i
        Return myPoints

    End Function
    ''' <summary>
    ''' Explicit layout overlays two 32-bit Integers on the 8 bytes of one Double: m_Int1 at offset
    ''' 0 and m_Int2 at offset 4. Writing one view and reading the other reinterprets the bits
    ''' without numeric conversion. The constructors are private, so instances exist only inside
    ''' Pack and Unpack.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)>
    Public Class DoubleIntConv
        <System.Runtime.InteropServices.FieldOffset(0)>
        Private m_Int1 As Integer
        <System.Runtime.InteropServices.FieldOffset(4)>
        Private m_Int2 As Integer
        <System.Runtime.InteropServices.FieldOffset(0)>
        Private m_Double As Double
        Private Sub New(ByVal dValue As Double)
            ' The Integers are zeroed first and the Double written last, so the Double's 8 bytes
            ' fully define what Unpack reads.
            m_Int1 = 0 : m_Int2 = 0
            m_Double = dValue
        End Sub
        Private Sub New(ByVal iValue1 As Integer, ByVal iValue2 As Integer)
            ' The order is reversed here: the Double is zeroed first and the Integers written
            ' after, since writing the Double afterwards would overwrite both of them.
            m_Double = 0
            m_Int1 = iValue1 : m_Int2 = iValue2
        End Sub
        Public Shared Sub Unpack(ByVal dIn As Double, ByRef iOut1 As Integer, ByRef iOut2 As Integer)
            Dim converter As New DoubleIntConv(dIn)
            iOut1 = converter.m_Int1
            iOut2 = converter.m_Int2
        End Sub
        Public Shared Sub Pack(ByVal iIn1 As Integer, ByVal iIn2 As Integer, ByRef dOut As Double)
            Dim converter As New DoubleIntConv(iIn1, iIn2)
            dOut = converter.m_Double
        End Sub
    End Class

End Module
