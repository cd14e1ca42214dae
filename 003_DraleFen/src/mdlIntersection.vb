Option Compare Text
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module mdlIntersection

    ''' <summary>
    ''' Orders the sketch's lines and arcs into one open or closed chain, then writes one
    ''' tab-separated point per corner in millimetres. Any gap, or a line connected at neither end,
    ''' ends the run with a message and no file.
    ''' </summary>
    Public Sub IntersectSketch(ByVal mySketch As Sketch)

        Dim myObj As Object
        Dim mySeg As SketchSegment
        Dim myLineSeg As SketchLine
        Dim myArcSeg As SketchArc
        Dim myStartPt As SketchPoint
        Dim myEndPt As SketchPoint
        Dim i, j, iFound, k As Integer
        Dim myCurPt, myNextPt, myStartPt3d, myEndPt3d As clsPoint3d
        Dim boolFoundStartPt, boolFoundEndPt As Boolean
        Dim boolReversed() As Boolean = Nothing
        Dim myLine1, myLine2 As clsLine3d
        Dim strFile As String
        Dim swStream As System.IO.StreamWriter
        Dim myTran As MathTransform
        Dim myCoordSystem As CoordinateSystemFeatureData
        Dim selFeat As Feature

        'Make array of all segments (lines and arcs) in the sketch
        myObj = mySketch.GetSketchSegments()

        If myObj Is Nothing Then Exit Sub

        'If coordinate system selected, find transform to that coordinate system
        If selMgr.GetSelectedObjectCount2(-1) = 1 AndAlso _
            selMgr.GetSelectedObjectType3(1, -1) = swSelectType_e.swSelCOORDSYS Then

            selFeat = selMgr.GetSelectedObject6(1, -1)
            myCoordSystem = selFeat.GetDefinition
            myTran = myCoordSystem.Transform
            ' Inverted so that model points are expressed in the selected coordinate system rather
            ' than the other way round.
            myTran = myTran.Inverse
        Else
            'Else just create blank transform (no transformation)
            myTran = myMathUtil.CreateTransform(Nothing)
        End If

        ' From here on k is the index of the last segment still in use. Entries after k are left
        ' over from the filtering below and are never read.
        k = UBound(myObj) ' index of the last segment

        'Don't bother searching construction geometry
        i = 0
        Do While i <= k
            mySeg = myObj(i)
            ' And binds tighter than Or, so this removes construction geometry and anything that
            ' is neither a line nor an arc.
            If mySeg.ConstructionGeometry Or _
                mySeg.GetType <> swSketchSegments_e.swSketchLINE And Not mySeg.GetType = swSketchSegments_e.swSketchARC Then
                ' Shifts the rest down over the removed entry, so i is not advanced and the entry
                ' moved into slot i is checked next.
                For j = i To k - 1
                    myObj(j) = myObj(j + 1)
                Next j
                k = k - 1
            Else
                i += 1
            End If
        Loop

        'Only do something if valid sketch exists!
        If k < 1 Then
            ' Reached when k is 0 or less, that is, when fewer than two usable segments remain.
            MsgBox("There are not enough valid segments in this sketch - you can only use lines and arcs which are not construction geometry.")
            Exit Sub
        End If

        ' boolReversed(i) is True when segment i is walked from its end point back to its start
        ' point.
        ReDim boolReversed(k)

        'Find a line to start the chain from: a line with a free end, else the first line
        iFound = -1 'Store start position
        For i = 0 To k
            mySeg = myObj(i)
            If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                myLineSeg = mySeg
                myStartPt = myLineSeg.GetStartPoint2
                myEndPt = myLineSeg.GetEndPoint2

                'Construct a 3D point for the start and end point
                myCurPt = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)
                myNextPt = New clsPoint3d(myEndPt.X, myEndPt.Y, myEndPt.Z)
                'Make sure that we find a point which is attached to another segment (other than itself!)
                boolFoundStartPt = False
                boolFoundEndPt = False
                For j = 0 To k
                    If j <> i Then
                        mySeg = myObj(j)
                        If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                            myLineSeg = mySeg
                            myStartPt = myLineSeg.GetStartPoint2
                            myEndPt = myLineSeg.GetEndPoint2
                        Else
                            myArcSeg = mySeg
                            myStartPt = myArcSeg.GetStartPoint2
                            myEndPt = myArcSeg.GetEndPoint2
                        End If
                        myStartPt3d = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)
                        myEndPt3d = New clsPoint3d(myEndPt.X, myEndPt.Y, myEndPt.Z)
                        'Check whether the line's end points are shared with this segment
                        If myCurPt = myStartPt3d Or myCurPt = myEndPt3d Then
                            boolFoundStartPt = True
                        End If
                        If myNextPt = myStartPt3d Or myNextPt = myEndPt3d Then
                            boolFoundEndPt = True
                        End If
                    End If
                Next j
                'A line with a free end is the start of the chain
                If Not boolFoundStartPt Or Not boolFoundEndPt Then
                    'If neither start nor end point is connected, we have picked up an unattached line - exit here!
                    If Not boolFoundStartPt And Not boolFoundEndPt Then
                        MsgBox("Found an unconnected straight line.")
                        Exit Sub
                    End If
                    ' The chain starts at the free end. If the start point is free, walking begins
                    ' there and continues from the end point. Otherwise the end point is free and
                    ' the line is walked in reverse.
                    iFound = i
                    'Check for start or end of sketch
                    If Not boolFoundStartPt Then
                        myCurPt = myNextPt.Copy
                        boolReversed(0) = False
                    Else
                        boolReversed(0) = True
                    End If
                    GoTo L2 'Found acceptable line so carry on to find rest of the segments
                End If
                ' Remembers the first line as a fallback for when every line is connected at both
                ' ends, as in a closed loop.
                If iFound = -1 Then iFound = i
            End If
        Next i
        If iFound = -1 Then
            MsgBox("Cannot find any connected lines.")
            Exit Sub
        End If

        mySeg = myObj(iFound)
        If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
            myLineSeg = mySeg
            myEndPt = myLineSeg.GetEndPoint2
        Else
            myArcSeg = mySeg
            myEndPt = myArcSeg.GetEndPoint2
        End If
        myCurPt = New clsPoint3d(myEndPt.X, myEndPt.Y, myEndPt.Z)
        ' In the fallback the chain starts at the line's start point and runs forward.
        boolReversed(0) = False

L2:
        'Switch arrays around so that selected segment is first
        mySeg = myObj(0)
        ' Index 0 now holds the starting line. Each later step only searches indices i to k, so
        ' segments already placed are never matched again.
        myObj(0) = myObj(iFound)
        myObj(iFound) = mySeg

        For i = 1 To k
            'now look for next segment
            ' find the segment whose end points include myCurPt
            iFound = -1
            For j = i To k
                mySeg = myObj(j)
                If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                    myLineSeg = mySeg
                    myStartPt = myLineSeg.GetStartPoint2
                    myEndPt = myLineSeg.GetEndPoint2
                Else
                    myArcSeg = mySeg
                    myStartPt = myArcSeg.GetStartPoint2
                    myEndPt = myArcSeg.GetEndPoint2
                End If
                myStartPt3d = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)
                myEndPt3d = New clsPoint3d(myEndPt.X, myEndPt.Y, myEndPt.Z)
                ' The first unplaced segment touching myCurPt wins. Where more than one segment
                ' meets at a point, the lowest index is taken.
                If myCurPt = myStartPt3d Then '==> success with case 2
                    iFound = j
                    myNextPt = New clsPoint3d(myEndPt.X, myEndPt.Y, myEndPt.Z)
                    boolReversed(i) = False
                    Exit For
                ElseIf myCurPt = myEndPt3d Then '==> success with case 3
                    iFound = j
                    myNextPt = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)
                    boolReversed(i) = True
                    Exit For
                End If

            Next j

            If iFound = -1 Then
                MsgBox("There appears to be a gap between 2 of the segments.")
                Exit Sub
            End If
            'found next segment
            'swap next segment with the indexed segment
            mySeg = myObj(iFound)
            myObj(iFound) = myObj(i)
            myObj(i) = mySeg
            'set curPt for finding following line's link
            myCurPt = myNextPt.Copy
        Next i

        mySeg = myObj(0)
        If mySeg.GetType <> swSketchSegments_e.swSketchLINE Then
            MsgBox("The first section must be a straight line.")
            Exit Sub
        End If

        'Write the points to a text file next to the part
        strFile = IO.Path.ChangeExtension(Part.GetPathName, ".txt")
        ' False overwrites any existing text file.
        swStream = New System.IO.StreamWriter(strFile, False)

        mySeg = myObj(0)

        'Write the start point of the chain
        If Not boolReversed(0) Then
            If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                myLineSeg = mySeg
                myStartPt = myLineSeg.GetStartPoint2
            Else
                myArcSeg = mySeg
                myStartPt = myArcSeg.GetStartPoint2
            End If
        Else
            If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                myLineSeg = mySeg
                myStartPt = myLineSeg.GetEndPoint2
            Else
                myArcSeg = mySeg
                myStartPt = myArcSeg.GetEndPoint2
            End If
        End If
        myCurPt = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)

        myCurPt = TransformPoint(myTran, myCurPt)
        ' The API works in metres, so multiplying by 1000 gives millimetres. For example, 0.0254
        ' is written as 25.4.
        swStream.WriteLine(Math.Round(myCurPt.x * 1000, 2) & vbTab & Math.Round(myCurPt.y * 1000, 2) & vbTab & Math.Round(myCurPt.z * 1000, 2))


        ' Only lines produce points here. A line followed by a line gives their shared corner. A
        ' line, an arc and then a line gives the point where the two lines meet, in place of the
        ' arc's ends.
        For i = 0 To k - 1
            'write points for lines 0..k-1
            mySeg = myObj(i)
            If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                myLineSeg = mySeg
                myStartPt = myLineSeg.GetStartPoint2
                myEndPt = myLineSeg.GetEndPoint2
                myStartPt3d = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)
                myEndPt3d = New clsPoint3d(myEndPt.X, myEndPt.Y, myEndPt.Z)
                myLine1 = New clsLine3d(myStartPt3d, myEndPt3d)
                ' Reversing makes X2, Y2, Z2 the end that touches the next segment in the chain.
                If boolReversed(i) Then myLine1.Reverse()
                'if myObj(i+1) is a line
                mySeg = myObj(i + 1)
                If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                    'then create point x2,y2,z2 directly from first line
                    myCurPt = New clsPoint3d(myLine1.X2, myLine1.Y2, myLine1.Z2)
                    myCurPt = TransformPoint(myTran, myCurPt)
                    swStream.WriteLine( _
                    Math.Round(myCurPt.x * 1000, 2) & vbTab & Math.Round(myCurPt.y * 1000, 2) & vbTab & Math.Round(myCurPt.z * 1000, 2))
                    'If myObj(i+1) is an arc
                ElseIf i < k - 1 Then
                    ' The guard keeps i + 2 within 0..k. No point is written for an arc that is
                    ' the last segment, or for an arc that is followed by another arc.
                    mySeg = myObj(i + 2)
                    If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                        myLineSeg = mySeg
                        myStartPt = myLineSeg.GetStartPoint2
                        myEndPt = myLineSeg.GetEndPoint2
                        myStartPt3d = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)
                        myEndPt3d = New clsPoint3d(myEndPt.X, myEndPt.Y, myEndPt.Z)
                        myLine2 = New clsLine3d(myStartPt3d, myEndPt3d)
                        myCurPt = myLine1.Intersect2(myLine2) 'find intersection
                        myCurPt = TransformPoint(myTran, myCurPt)
                        swStream.WriteLine( _
                        Math.Round(myCurPt.x * 1000, 2) & vbTab & Math.Round(myCurPt.y * 1000, 2) & vbTab & Math.Round(myCurPt.z * 1000, 2))
                    End If

                End If
            End If
        Next i
        'Write the last point now
        mySeg = myObj(k)
        ' The last point is the far end of segment k, which is its start point when that segment
        ' is walked in reverse.
        If boolReversed(k) Then
            If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                myLineSeg = mySeg
                myStartPt = myLineSeg.GetStartPoint2
            Else
                myArcSeg = mySeg
                myStartPt = myArcSeg.GetStartPoint2
            End If
        Else
            If mySeg.GetType = swSketchSegments_e.swSketchLINE Then
                myLineSeg = mySeg
                myStartPt = myLineSeg.GetEndPoint2
            Else
                myArcSeg = mySeg
                myStartPt = myArcSeg.GetEndPoint2
            End If
        End If
        myCurPt = New clsPoint3d(myStartPt.X, myStartPt.Y, myStartPt.Z)
        myCurPt = TransformPoint(myTran, myCurPt)
        swStream.WriteLine(Math.Round(myCurPt.x * 1000, 2) & vbTab & Math.Round(myCurPt.y * 1000, 2) & vbTab & Math.Round(myCurPt.z * 1000, 2))

        'close output file and run notepad
        swStream.Close()
        ' The path is quoted so that folders with spaces still open.
        Shell("Notepad """ & strFile & """", AppWinStyle.NormalFocus)
    End Sub

    ''' <summary>
    ''' Every point goes through the transform. When no coordinate system was selected, myTran was
    ''' created from Nothing and is applied just the same.
    ''' </summary>
    Private Function TransformPoint(ByVal myTran As MathTransform, ByVal p1 As clsPoint3d) As clsPoint3d

        Dim myPoint As MathPoint
        Dim myArrayData As Object

        'Create a math point and transform it
        myArrayData = p1.SafeArray2
        myPoint = myMathUtil.CreatePoint(myArrayData)

        'transform the point with the matrix (don't leave the transformation blank, even if no transformation occurs)
        myPoint = myPoint.MultiplyTransform(myTran)

        myArrayData = myPoint.ArrayData

        'read the transformed point into the output node
        TransformPoint = New clsPoint3d(myArrayData(0), myArrayData(1), myArrayData(2))

    End Function

End Module
