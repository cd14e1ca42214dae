' Builds a twisted wire as a new part inside the active assembly. It asks for a file path, inserts
' a new part on the front plane, derives a centreline from the main swept faces and sweeps a
' twisted circular profile along it. Each optional start or end face set becomes a second
' centreline, bent so one end lands on the closest centre of the twisted sweep's two cap faces;
' that cap face is then swept along it without twist. The code reads and changes module-level
' state shared with other modules (Part, myAssy, selMgr, mySelectData, nextTPOffset). It also
' copies material from the first face set that has faces and writes the total length as a custom
' property.
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.sldworks
Imports System.Collections.Generic
Imports System
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Diagnostics
Imports System.Windows.Forms
Module mdlTwistedPair
    ''' <summary>
    ''' Each face in the three lists must belong to an assembly component, because its Transform2 is
    ''' read; myMainFaces must hold at least one face. On cancel or any failed step the sub returns
    ''' after a message, leaving whatever it already created in place.
    ''' </summary>
    Public Sub CreateTwistedPair(myStartFaces As List(Of Face2), _
                                 myMainFaces As List(Of Face2), _
                                 myEndFaces As List(Of Face2), _
                                 myOffsetTwist As Boolean, _
                                 myDiameter As Double, _
                                 myRadius As Double, _
                                 myTwistLength As Double, _
                                 myHideCable As Boolean)
        Dim myOppArray As New List(Of Double)
        Dim myLengthCorrection As Double = 0
        Dim myMaterial As Object = Nothing
        Dim myLengthAlongCurve As Double = 0

        ' Built from the incoming selMgr before selMgr is replaced below; ProcessSpline reuses
        ' this object to set selection marks.
        mySelectData = selMgr.CreateSelectData
        ' Falls back to Part when no component is being edited in context.
        Dim myModelDoc As ModelDoc2 = myAssy.GetEditTarget
        If myModelDoc Is Nothing Then
            myModelDoc = Part
        End If

        Dim mySaveFileDlg As SaveFileDialog = New SaveFileDialog
        Dim myDialogResult As System.Windows.Forms.DialogResult
        Dim myNewFilePath As String
        ' Repeats until a path is usable: No on the overwrite prompt or a failed delete shows the
        ' dialog again, and Cancel on either dialog leaves the sub. OverwritePrompt is off because
        ' the loop asks the question itself.
        Do
            'Get the new file name.
            mySaveFileDlg.Filter = "SolidWorks Part Files (*.sldprt)|*.sldprt"
            mySaveFileDlg.InitialDirectory = swApp.GetCurrentWorkingDirectory
            mySaveFileDlg.Title = "Please save the part file to create."
            mySaveFileDlg.OverwritePrompt = False
            myDialogResult = mySaveFileDlg.ShowDialog
            If Not myDialogResult = Windows.Forms.DialogResult.OK Then Return
            myNewFilePath = mySaveFileDlg.FileName

            'Confirm overwrite.
            If File.Exists(myNewFilePath) Then
                myDialogResult = MessageBox.Show("This file already exists - overwrite?", "Overwrite File", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If myDialogResult = Windows.Forms.DialogResult.Cancel Then
                    Return
                ElseIf myDialogResult = Windows.Forms.DialogResult.No Then
                    Continue Do
                Else
                    'Delete, on fail try again.
                    Try
                        ' The existing file is removed so InsertNewPart2 can create the part at
                        ' the same path.
                        File.Delete(myNewFilePath)
                    Catch ex As Exception
                        MsgBox("Error deleting " & myNewFilePath)
                        Continue Do
                    End Try
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

        'Select the Front plane as the base for the new part.
        Dim myBool As Boolean = False
        ' Tries two plane names in turn; the plane left selected becomes the base plane of the
        ' inserted part.
        myBool = myModelDoc.Extension.SelectByID2("Front Plane", "PLANE", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
        If Not myBool Then
            myBool = myModelDoc.Extension.SelectByID2("Front", "PLANE", 0, 0, 0, False, 0, Nothing, swSelectOption_e.swSelectOptionDefault)
            If Not myBool Then
                MsgBox("Cannot find ""Top Plane"".")
                Return
            End If
        End If

        ' Re-read from myModelDoc so item 1 is the plane selected just above.
        selMgr = myModelDoc.SelectionManager
        Dim myPlaneFeat As Feature = selMgr.GetSelectedObject6(1, -1)
        Dim mySelPlane As RefPlane = myPlaneFeat.GetSpecificFeature2()

        'Insert a new part into this file
        myAssy = myModelDoc
        ' Only a return value of 1 counts as success; afterwards the new part is being edited in
        ' context.
        Dim retVal As Integer = myAssy.InsertNewPart2(myNewFilePath, mySelPlane)
        If retVal <> 1 Then
            MsgBox("Error inserting new part.")
            Return
        End If

        'Activate the new part
        Dim errs As Integer
        Part = swApp.ActivateDoc3(Part.GetPathName, False, swRebuildOnActivation_e.swRebuildActiveDoc, errs)
        ' Closes any sketch left open so the 3D sketch below starts on its own.
        If Part.GetActiveSketch2 IsNot Nothing Then Part.InsertSketch2(True)

        'Process the main swept faces.
        Dim myTransArray As New List(Of MathTransform)
        ' One transform per face, in the same order as the faces, so
        ' GetSplinePointsAlongSweptSurfaces receives them paired by index.
        For Each face As Face2 In myMainFaces
            Dim myEnt As Entity = face
            Dim myComp As Component2 = myEnt.GetComponent()
            myTransArray.Add(myComp.Transform2)
        Next

        ' The result is a flat list of x,y,z triples; an empty list means no centreline could be
        ' found.
        Dim mySplineArray As List(Of Double) = GetSplinePointsAlongSweptSurfaces(myMainFaces, myTransArray, 0)
        If mySplineArray.Count = 0 Then
            MsgBox("Error getting centreline of main swept faces.")
            Return
        End If

        Part.Insert3DSketch2(False)
        Dim mySketchMgr As SketchManager = Part.SketchManager
        Dim mySplineSeg As SketchSegment = mySketchMgr.CreateSpline2(mySplineArray.ToArray, False)
        Part.GraphicsRedraw2()

        Dim i As Integer
        ' If the spline could not be made, the centreline points are drawn as plain sketch points
        ' and the sub stops there. AddToDB stops them from snapping onto each other.
        If mySplineSeg Is Nothing Then
            mySketchMgr.AddToDB = True
            ' Steps over whole triples: 12 values give i = 0, 3, 6, 9, which is four points.
            For i = 0 To mySplineArray.Count - 3 Step 3
                mySketchMgr.CreatePoint(mySplineArray(i), mySplineArray(i + 1), mySplineArray(i + 2))
            Next
            mySketchMgr.AddToDB = False
            Return
        End If

        'Process the spline into a part file, replicating the circle hole.
        Part.Insert3DSketch2(True)
        ' Re-read after the part insert, so the features that follow go into the new part.
        myModelDoc = myAssy.GetEditTarget
        ' Returns the twisted sweep feature, not a plane, and writes the helical length into
        ' myLengthAlongCurve.
        myPlaneFeat = ProcessSpline(mySplineSeg, myModelDoc, myOffsetTwist, myDiameter, myRadius, myTwistLength, myLengthAlongCurve)
        If myPlaneFeat Is Nothing Then
            MsgBox("Error creating twisted pair sweep feature.")
            Return
        End If

        'Find the end faces from the twisted pair sweep.
        Dim myFaces = myPlaneFeat.GetFaces
        If myFaces Is Nothing Then
            MsgBox("Error creating twisted pair sweep feature.")
            Return
        End If

        Dim myStartFace As Face2 = Nothing
        Dim myEndFace As Face2 = Nothing
        Dim myMidFace As Face2 = Nothing

        'Find the largest face (main end sweep face).
        Dim myMaxFace As Integer = 0
        Dim myMaxArea As Double = 0
        Dim myFace As Face2
        For i = 0 To UBound(myFaces)
            myFace = myFaces(i)
            Dim myCalcArea As Double = myFace.GetArea
            If myCalcArea > myMaxArea Then
                myMaxFace = i
                myMaxArea = myCalcArea
            End If
        Next

        'Get the opposite end face (end sweep face).
        'Get the middle face (main sweep face).
        For i = 0 To UBound(myFaces)
            If i <> myMaxFace And myStartFace Is Nothing Then
                myStartFace = myFaces(i)
            ElseIf i <> myMaxFace Then
                myEndFace = myFaces(i)
            Else
                myMidFace = myFaces(i)
            End If
        Next

        'Get the first edge of the starting face.
        Dim myEdgeArray = myStartFace.GetEdges
        Dim myEdge As Edge = myEdgeArray(0)
        Dim myCurve As Curve = myEdge.GetCurve
        Dim myCirc = myCurve.CircleParams
        mySplineArray.Clear()
        mySplineArray.Add(myCirc(0))
        mySplineArray.Add(myCirc(1))
        mySplineArray.Add(myCirc(2))
        myEdgeArray = myEndFace.GetEdges
        myEdge = myEdgeArray(0)
        myCurve = myEdge.GetCurve
        myCirc = myCurve.CircleParams
        mySplineArray.Add(myCirc(0))
        mySplineArray.Add(myCirc(1))
        mySplineArray.Add(myCirc(2))


        'Process the surface along the start face exposed by the extrude cut.
        If myStartFaces.Count > 0 Then

            ' Material of the first start face's feature is kept and applied to the new part near
            ' the end.
            Dim myFeature As Feature = myStartFaces(0).GetFeature
            myMaterial = myFeature.GetMaterialPropertyValues2(swInConfigurationOpts_e.swThisConfiguration, Nothing)

            myTransArray.Clear()
            For Each face As Face2 In myStartFaces
                Dim myEnt As Entity = face
                Dim myComp As Component2 = myEnt.GetComponent()
                myTransArray.Add(myComp.Transform2)
            Next

            Dim mySplineArray2 As List(Of Double)
            mySplineArray2 = GetSplinePointsAlongSweptSurfaces(myStartFaces, myTransArray, myLengthCorrection)
            myLengthAlongCurve += myLengthCorrection
            If mySplineArray2.Count = 0 Then
                MsgBox("Error getting centreline of starting face.")
                Return
            End If

            'Pick the closest spline point to start.
            Dim iClosest As Integer = 0
            Dim myPoint3d As clsPoint3d
            myPoint3d = New clsPoint3d(mySplineArray(0), mySplineArray(1), mySplineArray(2))
            Dim myNewPoint3d As clsPoint3d
            myNewPoint3d = New clsPoint3d(mySplineArray2(0), mySplineArray2(1), mySplineArray2(2))
            Dim myDis As Double = myPoint3d.Dist(myNewPoint3d)
            Dim myDisEnd As Double
            myNewPoint3d = New clsPoint3d(mySplineArray2(mySplineArray2.Count - 3), mySplineArray2(mySplineArray2.Count - 2), mySplineArray2(mySplineArray2.Count - 1))
            myDisEnd = myPoint3d.Dist(myNewPoint3d)
            If myDisEnd < myDis Then
                iClosest = 1
                myDis = myDisEnd
            End If
            myPoint3d = New clsPoint3d(mySplineArray(mySplineArray.Count - 3), mySplineArray(mySplineArray.Count - 2), mySplineArray(mySplineArray.Count - 1))
            myDisEnd = myPoint3d.Dist(myNewPoint3d)
            If myDisEnd < myDis Then
                iClosest = 2
                myDis = myDisEnd
            End If
            myNewPoint3d = New clsPoint3d(mySplineArray2(0), mySplineArray2(1), mySplineArray2(2))
            myDisEnd = myPoint3d.Dist(myNewPoint3d)
            If myDisEnd < myDis Then
                iClosest = 3
            End If

            ' myPoint3d becomes the chosen anchor centre and myFace the cap face there. Cases 1
            ' and 2 reverse mySplineArray2 so its nearest point comes first.
            If iClosest = 0 Then
                myPoint3d = New clsPoint3d(mySplineArray(0), mySplineArray(1), mySplineArray(2))
                myFace = myStartFace
            ElseIf iClosest = 1 Then
                myPoint3d = New clsPoint3d(mySplineArray(0), mySplineArray(1), mySplineArray(2))
                myFace = myStartFace
                ' Inserting each triple at positions 0 to 2 keeps x,y,z order inside the triple
                ' but reverses the triples: A, B, C becomes C, B, A.
                For i = 0 To mySplineArray2.Count - 3 Step 3
                    myOppArray.Insert(0, mySplineArray2(i))
                    myOppArray.Insert(1, mySplineArray2(i + 1))
                    myOppArray.Insert(2, mySplineArray2(i + 2))
                Next
                mySplineArray2.Clear()
                mySplineArray2.AddRange(myOppArray.ToArray)
                myOppArray.Clear()
            ElseIf iClosest = 2 Then
                myPoint3d = New clsPoint3d(mySplineArray(mySplineArray.Count - 3), mySplineArray(mySplineArray.Count - 2), mySplineArray(mySplineArray.Count - 1))
                For i = 0 To mySplineArray2.Count - 3 Step 3
                    myOppArray.Insert(0, mySplineArray2(i))
                    myOppArray.Insert(1, mySplineArray2(i + 1))
                    myOppArray.Insert(2, mySplineArray2(i + 2))
                Next
                mySplineArray2.Clear()
                mySplineArray2.AddRange(myOppArray.ToArray)
                myOppArray.Clear()
                myFace = myEndFace
            Else
                myPoint3d = New clsPoint3d(mySplineArray(mySplineArray.Count - 3), mySplineArray(mySplineArray.Count - 2), mySplineArray(mySplineArray.Count - 1))
                myFace = myEndFace
            End If

            ' Count / 3 is a Double division and is converted back to Integer here.
            Dim myNumberPoints As Integer = mySplineArray2.Count / 3
            ' Offset that would move the first centreline point onto the anchor centre.
            Dim mySplineOffset = New clsPoint3d(myPoint3d.x - mySplineArray2(0), myPoint3d.y - mySplineArray2(1), myPoint3d.z - mySplineArray2(2))

            'Step along the spline arrays, adjusting them to fit together.
            Dim myLastSeg As Integer = myNumberPoints - 1
            ' Point i moves by offset × (last − i) / last, so the first point lands on the anchor
            ' and the last point stays put. With 5 points the weights are 1, 0.75, 0.5, 0.25 and
            ' 0. There must be at least two points, or the division is by zero.
            For i = 0 To myLastSeg
                myPoint3d = New clsPoint3d(mySplineArray2(i * 3), mySplineArray2(i * 3 + 1), mySplineArray2(i * 3 + 2))
                myPoint3d += mySplineOffset * (myLastSeg - i) / myLastSeg
                mySplineArray2(i * 3) = myPoint3d.x
                mySplineArray2(i * 3 + 1) = myPoint3d.y
                mySplineArray2(i * 3 + 2) = myPoint3d.z
            Next

            ' The bent centreline is drawn as a 3D sketch in the new part, then closed before
            ' sweeping.
            myModelDoc.ClearSelection2(True)
            myModelDoc.Insert3DSketch2(False)
            Dim mySketchMgr2 As SketchManager = myModelDoc.SketchManager
            Dim mySplineSeg2 As SketchSegment = mySketchMgr2.CreateSpline2(mySplineArray2.ToArray, False)
            myModelDoc.GraphicsRedraw2()

            ' Closing the 3D sketch first lets ProcessSpline2 open a sketch on the cap face.
            myModelDoc.Insert3DSketch2(True)
            ' myFace is the cap face that the extension starts from.
            ProcessSpline2(mySplineSeg2, myModelDoc, myFace)
        End If

        'Process the surface along the end face exposed by the extrude cut.
        If myEndFaces.Count > 0 Then

            ' Same steps as the start block. Material is taken here only if the start faces gave
            ' none. The nearest-point test again compares against both twisted-sweep centres, so
            ' this extension may attach at either end.
            Dim myFeature As Feature = myEndFaces(0).GetFeature

            If myMaterial Is Nothing Then myMaterial = myFeature.GetMaterialPropertyValues2(swInConfigurationOpts_e.swThisConfiguration, Nothing)

            myTransArray.Clear()
            For Each face As Face2 In myEndFaces
                Dim myEnt As Entity = face
                Dim myComp As Component2 = myEnt.GetComponent()
                myTransArray.Add(myComp.Transform2)
            Next

            Dim mySplineArray2 As List(Of Double)
            mySplineArray2 = GetSplinePointsAlongSweptSurfaces(myEndFaces, myTransArray, myLengthCorrection)
            myLengthAlongCurve += myLengthCorrection
            If mySplineArray2.Count = 0 Then
                MsgBox("Error getting centreline of end face.")
                Return
            End If

            'Pick the closest spline point to start.
            Dim iClosest As Integer = 0
            ' Same four-way nearest-pair test as for the start faces, against the same two cap
            ' centres.
            Dim myPoint3d As clsPoint3d
            myPoint3d = New clsPoint3d(mySplineArray(0), mySplineArray(1), mySplineArray(2))
            Dim myNewPoint3d As clsPoint3d
            myNewPoint3d = New clsPoint3d(mySplineArray2(0), mySplineArray2(1), mySplineArray2(2))
            Dim myDis As Double = myPoint3d.Dist(myNewPoint3d)
            Dim myDisEnd As Double
            myNewPoint3d = New clsPoint3d(mySplineArray2(mySplineArray2.Count - 3), mySplineArray2(mySplineArray2.Count - 2), mySplineArray2(mySplineArray2.Count - 1))
            myDisEnd = myPoint3d.Dist(myNewPoint3d)
            If myDisEnd < myDis Then
                iClosest = 1
                myDis = myDisEnd
            End If
            myPoint3d = New clsPoint3d(mySplineArray(mySplineArray.Count - 3), mySplineArray(mySplineArray.Count - 2), mySplineArray(mySplineArray.Count - 1))
            myDisEnd = myPoint3d.Dist(myNewPoint3d)
            If myDisEnd < myDis Then
                iClosest = 2
                myDis = myDisEnd
            End If
            myNewPoint3d = New clsPoint3d(mySplineArray2(0), mySplineArray2(1), mySplineArray2(2))
            myDisEnd = myPoint3d.Dist(myNewPoint3d)
            If myDisEnd < myDis Then
                iClosest = 3
            End If

            ' Same anchor, cap-face and reversal choice as the start block.
            If iClosest = 0 Then
                myPoint3d = New clsPoint3d(mySplineArray(0), mySplineArray(1), mySplineArray(2))
                myFace = myStartFace
            ElseIf iClosest = 1 Then
                myPoint3d = New clsPoint3d(mySplineArray(0), mySplineArray(1), mySplineArray(2))
                myFace = myStartFace
                For i = 0 To mySplineArray2.Count - 3 Step 3
                    myOppArray.Insert(0, mySplineArray2(i))
                    myOppArray.Insert(1, mySplineArray2(i + 1))
                    myOppArray.Insert(2, mySplineArray2(i + 2))
                Next
                mySplineArray2.Clear()
                mySplineArray2.AddRange(myOppArray.ToArray)
                myOppArray.Clear()
            ElseIf iClosest = 2 Then
                myPoint3d = New clsPoint3d(mySplineArray(mySplineArray.Count - 3), mySplineArray(mySplineArray.Count - 2), mySplineArray(mySplineArray.Count - 1))
                For i = 0 To mySplineArray2.Count - 3 Step 3
                    myOppArray.Insert(0, mySplineArray2(i))
                    myOppArray.Insert(1, mySplineArray2(i + 1))
                    myOppArray.Insert(2, mySplineArray2(i + 2))
                Next
                mySplineArray2.Clear()
                mySplineArray2.AddRange(myOppArray.ToArray)
                myOppArray.Clear()
                myFace = myEndFace
            Else
                myPoint3d = New clsPoint3d(mySplineArray(mySplineArray.Count - 3), mySplineArray(mySplineArray.Count - 2), mySplineArray(mySplineArray.Count - 1))
                myFace = myEndFace
            End If

            Dim myNumberPoints As Integer = mySplineArray2.Count / 3
            Dim mySplineOffset = New clsPoint3d(myPoint3d.x - mySplineArray2(0), myPoint3d.y - mySplineArray2(1), myPoint3d.z - mySplineArray2(2))

            'Step along the spline arrays, adjusting them to fit together.
            Dim myLastSeg As Integer = myNumberPoints - 1
            ' Same linear blend: the first point lands on the anchor and the last point is
            ' unchanged.
            For i = 0 To myLastSeg
                myPoint3d = New clsPoint3d(mySplineArray2(i * 3), mySplineArray2(i * 3 + 1), mySplineArray2(i * 3 + 2))
                myPoint3d += mySplineOffset * (myLastSeg - i) / myLastSeg
                mySplineArray2(i * 3) = myPoint3d.x
                mySplineArray2(i * 3 + 1) = myPoint3d.y
                mySplineArray2(i * 3 + 2) = myPoint3d.z
            Next

            myModelDoc.ClearSelection2(True)
            myModelDoc.Insert3DSketch2(False)
            Dim mySketchMgr2 As SketchManager = myModelDoc.SketchManager
            Dim mySplineSeg2 As SketchSegment = mySketchMgr2.CreateSpline2(mySplineArray2.ToArray, False)
            myModelDoc.GraphicsRedraw2()

            myModelDoc.Insert3DSketch2(True)
            ProcessSpline2(mySplineSeg2, myModelDoc, myFace)
        End If

        ' Material goes to the new part. The Length property that follows is multiplied by 1000
        ' because API lengths are in metres.
        If Not myMaterial Is Nothing Then myModelDoc.MaterialPropertyValues = myMaterial

        'Add the total length to the file information.
        SetVariable(myModelDoc.Extension.CustomPropertyManager(""), "Length", CStr(myLengthAlongCurve * 1000))

        'Go back to the assembly doc.
        myAssy.EditAssembly()

        'Toggle the start and end offset.
        nextTPOffset = Not nextTPOffset

        'Hide the first face component (in main assembly).
        If myHideCable Then
            ' The component of the first main face is left out of the BOM, selected and hidden
            ' through mdlSolidWorks.Part, then the selection is cleared.
            Dim myEnt As Entity = myMainFaces(0)
            Dim myComp As Component2 = myEnt.GetComponent()
            myComp.ExcludeFromBOM = True
            myComp.Select4(False, Nothing, False)
            mdlSolidWorks.Part.HideComponent2()
            mdlSolidWorks.Part.ClearSelection2(True)
        End If

    End Sub

    ''' <summary>
    ''' Sweeps a circle of radius myRadius along mySeg with a twist. First a plane is made at the
    ''' path's first spline point. A second plane is made at angle myStart about a centreline drawn
    ''' on the first. The circle is drawn on the second plane, offset half of myDiameter from the
    ''' path. Returns the sweep feature, or whatever InsertProtrusionSwept3 gives on failure, and
    ''' writes the helical length to outLength.
    ''' </summary>
    Private Function ProcessSpline(ByVal mySeg As SketchSegment, ByVal myDoc As ModelDoc2, ByVal isOffset As Boolean, ByVal myDiameter As Double, ByVal myRadius As Double, ByVal myTwistLength As Double, ByRef outLength As Double) As Feature
        Dim mySketchMgr As SketchManager = myDoc.SketchManager
        Dim myLength As Double = mySeg.GetLength
        ' Turns are capped at 100. Example: a 0.5 path with twist length 0.02 gives 25 turns.
        Dim myTurns As Double = Math.Min(100, myLength / myTwistLength)

        'Get the start point of the seg.
        Dim myPoint As SketchPoint
        Dim mySplineSeg As SketchSpline
        ' Angle in radians for the second reference plane, computed from the module's pi.
        Dim myStart = pi / 2 - Math.Atan(10 / pi)

        mySplineSeg = mySeg

        'GET THE SKETCH POINTS ON THE SPLINE
        Dim myLen As Double = mySeg.GetLength

        'Create an array to store the start point.
        Dim mySplineArray() As Double
        Dim myMathPoint As MathPoint
        Dim pts As Object

        'Get the points
        pts = mySplineSeg.GetPoints2

        'Create a math point from the first spline point.
        myPoint = pts(0)
        ' The first spline point's coordinates are copied to an array so myMathUtil can make a
        ' MathPoint for the transform below.
        ReDim mySplineArray(0 To 2)
        mySplineArray(0) = myPoint.X
        mySplineArray(1) = myPoint.Y
        mySplineArray(2) = myPoint.Z
        pts = mySplineArray
        myMathPoint = myMathUtil.CreatePoint(pts)


        'Select the start of the segment as a guide point.
        mySelectData.Mark = 0
        mySeg.Select4(False, mySelectData)
        mySelectData.Mark = 1
        myPoint.Select4(True, mySelectData)

        Dim myFeatMgr As FeatureManager
        Dim myPlaneFeat As Feature
        Dim myRefPlaneTemp1, myRefPlaneTemp2 As RefPlane

        myFeatMgr = myDoc.FeatureManager
        myRefPlaneTemp1 = myFeatMgr.InsertRefPlane(2, 0, swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Coincident, 0, 0, 0)
        myPlaneFeat = myRefPlaneTemp1
        myPlaneFeat.Select2(False, 0)
        myDoc.SketchManager.InsertSketch(True)
        myDoc.ClearSelection2(True)

        'Draw a centreline at the start point.
        mySketchMgr.AddToDB = True
        ' This centreline from the sketch origin along sketch x becomes the axis reference for the
        ' angled second plane.
        Dim axisLineSeg As SketchSegment = mySketchMgr.CreateCenterLine(0, 0, 0, 0.1, 0, 0)
        mySketchMgr.AddToDB = False
        myDoc.ClearSelection2(True)

        myDoc.SketchManager.InsertSketch(True)
        ' The plane is selected with mark 0 and the centreline with mark 1; isOffset decides
        ' whether the angle is flipped.
        myPlaneFeat.Select2(False, 0)
        mySelectData.Mark = 1
        axisLineSeg.Select4(True, mySelectData)
        If isOffset = False Then
            myRefPlaneTemp2 = myFeatMgr.InsertRefPlane(CInt(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Angle Or swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_OptionFlip), myStart, CInt(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Coincident), 0, 0, 0)
        Else
            myRefPlaneTemp2 = myFeatMgr.InsertRefPlane(CInt(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Angle), myStart, CInt(swRefPlaneReferenceConstraints_e.swRefPlaneReferenceConstraint_Coincident), 0, 0, 0)
        End If
        Dim myPlaneFeat2 As Feature
        myPlaneFeat2 = myRefPlaneTemp2
        myPlaneFeat2.Select2(False, 0)
        myDoc.SketchManager.InsertSketch(True)
        myDoc.ClearSelection2(True)

        'Transform the start point into the sketch.
        Dim mySketch As Sketch
        mySketch = myDoc.GetActiveSketch2
        ' Moves the model-space start point into the second plane's sketch coordinates, so the
        ' circle can be placed relative to it.
        Dim myTran As MathTransform = mySketch.ModelToSketchTransform
        Dim myNewMathPoint As MathPoint
        myNewMathPoint = myMathPoint.MultiplyTransform(myTran)
        pts = myNewMathPoint.ArrayData

        'Draw a circle.
        mySketchMgr.AddToDB = True
        Dim circleSegB As SketchSegment
        ' The circle centre is shifted half of myDiameter along sketch x, positive without offset
        ' and negative with it. Calls with opposite isOffset therefore put their profiles on
        ' opposite sides of the path.
        If isOffset = False Then
            circleSegB = mySketchMgr.CreateCircleByRadius(pts(0) + myDiameter / 2, pts(1) + 0, 0, myRadius)
        Else
            circleSegB = mySketchMgr.CreateCircleByRadius(pts(0) - myDiameter / 2, pts(1) + 0, 0, myRadius)
        End If
        mySketchMgr.AddToDB = False
        myDoc.ClearSelection2(True)

        'Create path and profile sketches.
        Dim profileSketch As Feature = mySketch
        myDoc.SketchManager.InsertSketch(True)
        Dim pathSketch As Feature = mySeg.GetSketch
        myDoc.ClearSelection2(True)

        'Select the profile then guide for sweeping.
        profileSketch.Select2(False, 1)
        pathSketch.Select2(True, 4)

        'Sweep.
        Dim myFeature As Feature
        ' Twist angle is turns × 2π radians, so 25 turns give 50π.
        myFeature = myFeatMgr.InsertProtrusionSwept3(False, False, 8, False, False, 0, 0, False, 0, 0, 0, 0, False, True, True, myTurns * 2 * pi, True)
        myDoc.ClearSelection2(True)

        'Write the length of the filament.
        outLength = Math.Sqrt(myLen ^ 2 + (pi * myDiameter * myTurns) ^ 2)

        Return myFeature
    End Function


    ''' <summary>
    ''' Sweeps the outline of myFace along mySeg with no twist: a sketch is opened on the face, the
    ''' face's edges are converted into it, and the sketch is swept along the path's sketch.
    ''' </summary>
    Private Sub ProcessSpline2(ByVal mySeg As SketchSegment, ByVal myDoc As ModelDoc2, ByVal myFace As Face2)
        Dim mySketchMgr As SketchManager = myDoc.SketchManager
        Dim myFeatMgr As FeatureManager = myDoc.FeatureManager
        'Sketch on the start face and convert entities.
        Dim myEnt As Entity = myFace
        myEnt.Select4(False, Nothing)
        mySketchMgr.InsertSketch(True)
        Dim mySketch As Sketch
        mySketch = myDoc.GetActiveSketch2
        Dim profileSketch As Feature = mySketch
        myEnt = myFace
        ' The face is selected again so SketchUseEdge2 converts its edges into the open sketch.
        myEnt.Select4(False, Nothing)
        mySketchMgr.SketchUseEdge2(False)
        myDoc.ClearSelection2(True)
        mySketchMgr.InsertSketch(True)
        Dim pathSketch As Feature = mySeg.GetSketch
        profileSketch.Select2(False, 1)
        pathSketch.Select2(True, 4)

        'Sweep.
        Dim myFeature As Feature
        ' Blind end condition and a twist angle of 0.
        myFeature = myFeatMgr.InsertProtrusionSwept3(False, False, CInt(swEndConditions_e.swEndCondBlind), False, False, 1, 0, False, 0, 0, 0, 0, False, True, True, 0, True)
        myDoc.ClearSelection2(True)
    End Sub


    ''' <summary>
    ''' Returns a flat list of myNumPoints x,y,z triples spaced at equal arc length from the curve
    ''' point nearest the first spline point to the one nearest the last. myNumPoints must be at
    ''' least 2, because both the spacing and the parameter step divide by myNumPoints - 1.
    ''' </summary>
    Private Function GetPointsAlongCurve(ByVal mySeg As SketchSegment, ByVal myNumPoints As Integer) As List(Of Double)
        'Get a set of equal-distantly-spaced 3D points along the curve.
        Dim i, j As Integer
        Dim k As Double
        Dim myListPoints As New List(Of clsPoint3d)
        Dim myNewPoints As New List(Of clsPoint3d)

        Dim myEvalPoints As Object
        Dim myStart As Double
        Dim myEnd As Double
        Dim myLength As Double
        Dim myStep As Double
        Dim mySplineArray As New List(Of Double)
        Dim myTotalLength As Double
        Dim myCorrectedLength As Double

        Dim myCurve As Curve = mySeg.GetCurve
        Dim mySplineSeg As SketchSpline = mySeg

        'Need to confirm curve direction.
        'Get range of curve.
        Dim hasEndParams As Boolean
        Dim isClosed As Boolean
        Dim isPeriodic As Boolean
        ' The parameters from GetEndParams are replaced just below by the parameters of the
        ' closest points.
        hasEndParams = myCurve.GetEndParams(myStart, myEnd, isClosed, isPeriodic)

        'Find the closest point to the start of the curve spline point.
        Dim myPt As Object
        Dim pts As Object
        pts = mySplineSeg.GetPoints2
        Dim mySketchPt As SketchPoint = pts(0)
        ' GetClosestPointOn returns x, y, z and then the curve parameter, hence item 3.
        myPt = myCurve.GetClosestPointOn(mySketchPt.X, mySketchPt.Y, mySketchPt.Z)
        myStart = myPt(3)
        mySketchPt = pts(UBound(pts))
        myPt = myCurve.GetClosestPointOn(mySketchPt.X, mySketchPt.Y, mySketchPt.Z)
        myEnd = myPt(3)

        ' Example: parameters −0.8 and −0.2 become 0.8 and 0.2, then are swapped to start 0.2 and
        ' end 0.8.
        If myStart < 0 Then
            'Correct for this bug... the range of the curve is always positive.
            myStart *= -1
            myEnd *= -1
            Dim myTemp As Double = myStart
            myStart = myEnd
            myEnd = myTemp
        End If
        myLength = myCurve.GetLength2(myStart, myEnd)
        ' Target arc length per gap; a length of 0.3 with 4 points gives 0.1.
        myTotalLength = myLength / (myNumPoints - 1)

        'Initialize.
        myStep = (myEnd - myStart) / (myNumPoints - 1)
        myEvalPoints = myCurve.Evaluate(myStart)
        myListPoints.Add(New clsPoint3d(myEvalPoints(0), myEvalPoints(1), myEvalPoints(2)))

        'Get other points.
        For j = 1 To myNumPoints - 1
            'Get the first guess.
            k = myStart + myStep * j
            myLength = myCurve.GetLength3(myStart, k)
            myCorrectedLength = myTotalLength * j

            'Reduce the step repeatedly until within length tolerance.
            Dim ctr As Integer = 0
            Dim myClosestLength As Double
            Dim myClosestK As Double
            Dim myNewLength As Double

            ' Iterates until the length from start to k is within myTol of j × spacing.
            While Math.Abs(myLength - myCorrectedLength) > myTol
                ctr += 1
                myNewLength = myLength - myCorrectedLength
                ' Keeps the k with the smallest length error seen, for the fallback.
                If ctr = 1 Or Math.Abs(myNewLength) < Math.Abs(myClosestLength) Then
                    myClosestLength = myNewLength
                    myClosestK = k
                End If
                ' For the first 99 tries k becomes start + (k − start) × target / length. Example:
                ' start 0, k 0.5, length 0.12 and target 0.10 give k ≈ 0.417. From try 100 the
                ' correction is divided by (ctr − 90) / 10, which gives smaller steps.
                If ctr < 100 Then
                    k -= (k - myStart) * myNewLength / myLength
                ElseIf ctr < 2000 Then
                    'Reduce the step if it hasn't yet found suitable point.
                    k -= (k - myStart) * myNewLength / (myLength * ((ctr - 90) / 10))
                Else
                    'Go back to the closest length.
                    k = myClosestK
                    ' After 2000 tries the best k is used and its error is printed in thousandths
                    ' of the length unit. The point is also stored in myNewPoints, and the loop is
                    ' left.
                    myLength = myCurve.GetLength3(myStart, k)
                    myNewLength = myLength - myCorrectedLength
                    Debug.Print(CStr(Math.Round(myNewLength * 1000, 5)))
                    myEvalPoints = myCurve.Evaluate(k)
                    myNewPoints.Add(New clsPoint3d(myEvalPoints(0), myEvalPoints(1), myEvalPoints(2)))
                    Exit While
                End If
                myLength = myCurve.GetLength3(myStart, k)
            End While

            'Add points to the list.
            myEvalPoints = myCurve.Evaluate(k)
            ' Each accepted k, including a fallback one, adds one point, so the list ends with
            ' myNumPoints points.
            myListPoints.Add(New clsPoint3d(myEvalPoints(0), myEvalPoints(1), myEvalPoints(2)))
        Next

        'Write the points to the spline array.
        For i = 0 To myListPoints.Count - 1
            mySplineArray.Add(myListPoints(i).x)
            mySplineArray.Add(myListPoints(i).y)
            mySplineArray.Add(myListPoints(i).z)
        Next

        Return mySplineArray

    End Function

End Module
