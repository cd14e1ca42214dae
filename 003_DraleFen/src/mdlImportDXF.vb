' Imports a DXF drawing into a SolidWorks part. ImportDXFFile asks for a file, makes sure a part
' is open, and calls ProcessDXFFile, which reads the text line by line into the module-level lists
' of layers, points, lines and faces. ImportDXFFile then builds surface bodies and one closed 3D
' sketch for each face, and puts all points and lines into one shared 3D sketch, dividing every
' coordinate by 1000. Colours come from a palette table that ReadDXFColors loads and DXFColorToRGB
' looks up. Option Compare Text makes every string = and <> comparison below case-insensitive, so
' entity and section names match in any letter case.
Option Compare Text

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module mdlImportDXF
    ''' <summary>
    ''' These are parse results shared between ProcessDXFFile, which clears and fills them, and
    ''' ImportDXFFile, which reads them afterwards. DXFColors is the exception: ReadDXFColors clears
    ''' and refills it itself.
    ''' </summary>
    Dim Faces3D As New List(Of clsSketch3d)
    ''' <summary>
    ''' Faces3D holds points already turned to model axes as (x, z, -y). DXFPoints3d and DXFLines3d
    ''' keep raw DXF coordinates and are turned only when written to the sketch.
    ''' </summary>
    Dim DXFPoints3d As New List(Of clsPoint3d)
    Dim DXFLines3d As New List(Of clsDXFLine)
    Dim DXFLayers As New List(Of DXFLayer)
    Dim DXFColors As New List(Of DXFColor)

    ''' <summary>
    ''' ImportDXFFile clears this list before each parse. DXFOutputPoints hands out this same list
    ''' object, so callers see any later clear.
    ''' </summary>
    Dim myOutputPts As New List(Of clsPoint3d)
    Function DXFOutputPoints() As List(Of clsPoint3d)
        Return myOutputPts
    End Function


    ''' <summary>
    ''' Returns False when the dialog is cancelled, no part can be found or made, or parsing fails.
    ''' Otherwise it returns True, even when the file held nothing to draw.
    ''' </summary>
    Function ImportDXFFile() As Boolean
        Dim success As Boolean
        Dim MyFileDialog As New OpenFileDialog
        MyFileDialog.Filter = "DXF Files (*.dxf)|*.dxf"
        Dim result As DialogResult = MyFileDialog.ShowDialog()
        If result <> Windows.Forms.DialogResult.OK Then Return False

        Dim DXFfile As String
        DXFfile = MyFileDialog.FileName

        Dim MyModel As ModelDoc2
        MyModel = swApp.ActiveDoc
        ' Any open document that is not a part, or no document at all, leads to a new part from
        ' the user's default part template. The import stops only when that template is unset,
        ' missing on disk, or fails to open.
        If MyModel Is Nothing OrElse MyModel.GetType <> swDocumentTypes_e.swDocPART Then
            Dim PartTemplate As String = swApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swDefaultTemplatePart)
            If PartTemplate = "" OrElse Not System.IO.File.Exists(PartTemplate) Then
                swApp.SendMsgToUser2("Please have a Part document active before running this macro.", swMessageBoxIcon_e.swMbStop, swMessageBoxBtn_e.swMbOk)
                Return False
            End If
            MyModel = swApp.NewDocument(PartTemplate, swDwgPaperSizes_e.swDwgPaperAsize, 0, 0)
            If MyModel Is Nothing Then
                swApp.SendMsgToUser2("Please have a Part document active before running this macro.", swMessageBoxIcon_e.swMbStop, swMessageBoxBtn_e.swMbOk)
                Return False
            End If
        End If


        ' The cast to PartDoc holds because the check above leaves a part document in MyModel.
        Dim myPart As PartDoc
        myPart = MyModel
        Dim mySketchMgr As SketchManager
        mySketchMgr = MyModel.SketchManager

        ' This is reset before parsing. ProcessDXFFile then refills the module lists that the rest
        ' of this function reads.
        myOutputPts.Clear()
        success = ProcessDXFFile(DXFfile)
        If Not success Then Return False

        Dim myBody As Body2
        Dim myCoords As New List(Of Double)
        Dim myCoordsArray
        Dim i As Integer
        Dim j As Integer

        ' Each face first goes in as one planar trimmed surface on a single new body. Coordinates
        ' are divided by 1000, so a DXF value of 250 becomes 0.25 in the API's metre units.
        If Faces3D.Count > 0 Then
            myBody = myPart.CreateNewBody
            For i = 0 To Faces3D.Count - 1
                myCoords.Clear()
                ' Points run from index 0 through NumPoints inclusive, the same range the sketch
                ' loop below uses for its closed outline.
                For j = 0 To Faces3D(i).NumPoints
                    myCoords.Add(Faces3D(i).Points(j).x / 1000)
                    myCoords.Add(Faces3D(i).Points(j).y / 1000)
                    myCoords.Add(Faces3D(i).Points(j).z / 1000)
                Next
                myCoordsArray = myCoords.ToArray
                success = myBody.CreatePlanarTrimSurfaceDLL(myCoordsArray, Nothing)
                ' When the outline is rejected as one planar surface, Triangulate splits the face
                ' and each triangle is added on its own, taking points three at a time. For
                ' example, with NumPoints = 5 the loop runs j = 0 and j = 3.
                If Not success Then
                    Dim triPt As clsSketch3d = Faces3D(i).Triangulate
                    For j = 0 To triPt.NumPoints - 2 Step 3
                        myCoords.Clear()
                        myCoords.Add(triPt.Points(j).x / 1000)
                        myCoords.Add(triPt.Points(j).y / 1000)
                        myCoords.Add(triPt.Points(j).z / 1000)
                        myCoords.Add(triPt.Points(j + 1).x / 1000)
                        myCoords.Add(triPt.Points(j + 1).y / 1000)
                        myCoords.Add(triPt.Points(j + 1).z / 1000)
                        myCoords.Add(triPt.Points(j + 2).x / 1000)
                        myCoords.Add(triPt.Points(j + 2).y / 1000)
                        myCoords.Add(triPt.Points(j + 2).z / 1000)
                        myCoordsArray = myCoords.ToArray
                        success = myBody.CreatePlanarTrimSurfaceDLL(myCoordsArray, Nothing)
                    Next
                End If
            Next
            ' Once every face is on the body, its surfaces are stitched into a body before
            ' features are made from it.
            myBody.CreateBodyFromSurfaces()
            Dim bodyArr
            Dim myFeature As Feature
            ' Stitching can give several bodies: the new body itself and each excess one become
            ' their own features.
            myFeature = myPart.CreateFeatureFromBody3(myBody, False, swCreateFeatureBodyOpts_e.swCreateFeatureBodySimplify)
            bodyArr = myBody.GetExcessBodyArray
            If Not bodyArr Is Nothing Then
                For i = 0 To UBound(bodyArr)
                    myBody = bodyArr(i)
                    myFeature = myPart.CreateFeatureFromBody3(myBody, False, swCreateFeatureBodyOpts_e.swCreateFeatureBodySimplify)
                Next
            End If
        End If

        ' Every face also becomes its own 3D sketch, a closed outline in which the wrap of k joins
        ' the last point back to point 0.
        For i = 0 To Faces3D.Count - 1
            MyModel.ClearSelection2(True)
            mySketchMgr.Insert3DSketch(False)
            ' AddToDB puts lines straight into the sketch without snapping to nearby geometry, and
            ' hiding display skips redraws. Both settings are put back before the sketch closes,
            ' so later sketching behaves normally.
            mySketchMgr.AddToDB = True
            mySketchMgr.DisplayWhenAdded = False
            For j = 0 To Faces3D(i).NumPoints
                Dim k As Integer
                k = j + 1
                ' Example: with NumPoints = 3 the segments are 0-1, 1-2, 2-3 and 3-0.
                If k > Faces3D(i).NumPoints Then k = 0
                Dim myLine As SketchSegment = mySketchMgr.CreateLine(Faces3D(i).Points(j).x / 1000, Faces3D(i).Points(j).y / 1000, Faces3D(i).Points(j).z / 1000, Faces3D(i).Points(k).x / 1000, Faces3D(i).Points(k).y / 1000, Faces3D(i).Points(k).z / 1000)
            Next
            mySketchMgr.DisplayWhenAdded = True
            mySketchMgr.AddToDB = False
            mySketchMgr.Insert3DSketch(True)
            MyModel.ClearSelection2(True)
        Next


        ' All points and lines share one 3D sketch. It is opened and closed around them with the
        ' same AddToDB and display settings as the face sketches.
        If DXFPoints3d.Count > 0 Or DXFLines3d.Count > 0 Then
            MyModel.ClearSelection2(True)
            MyModel.Insert3DSketch2(False)
            MyModel.SetAddToDB(True)
            MyModel.SetDisplayWhenAdded(False)

            For i = 0 To DXFPoints3d.Count - 1
                ' Points and lines go in as (x, z, -y), as the faces do, so DXF Z becomes model Y.
                MyModel.CreatePoint2(DXFPoints3d(i).x / 1000, DXFPoints3d(i).z / 1000, -DXFPoints3d(i).y / 1000)
            Next

            For i = 0 To DXFLines3d.Count - 1
                MyModel.CreateLine2(DXFLines3d(i).X1 / 1000, DXFLines3d(i).Z1 / 1000, -DXFLines3d(i).Y1 / 1000, DXFLines3d(i).X2 / 1000, DXFLines3d(i).Z2 / 1000, -DXFLines3d(i).Y2 / 1000)
            Next

            MyModel.SetDisplayWhenAdded(True)
            MyModel.SetAddToDB(False)
            MyModel.Insert3DSketch2(True)
            MyModel.ClearSelection2(True)

        End If


        Return True

    End Function

    ''' <summary>
    ''' Reads the DXF as plain text in two stages on one reader: first the LAYER table for layer
    ''' colours, then the ENTITIES section for POINT, LINE, POLYLINE, LWPOLYLINE and 3DFACE. Returns
    ''' False only when the file cannot be opened or an error occurs in the entity stage. Reaching
    ''' the end of the file early jumps to badExit and still returns True, keeping whatever was
    ''' read.
    ''' </summary>
    Private Function ProcessDXFFile(myFile As String) As Boolean
        Dim myReader As System.IO.StreamReader
        Dim myLine As String = ""
        Dim myPt As clsPoint3d
        Dim myCurLine As clsDXFLine
        Dim myLayer As DXFLayer
        Dim myLayerName As String
        Dim myColor As Integer
        Dim i As Integer
        Dim myVert As List(Of clsPoint3d)
        myVert = New List(Of clsPoint3d)
        Dim myEntityType As String
        Dim numPts As Integer
        Dim myCode As String
        Dim myValue As String = ""

        DXFPoints3d.Clear()
        DXFLines3d.Clear()
        DXFLayers.Clear()
        Faces3D.Clear()


        ' Colours load before the layer table is read, because each layer turns its colour index
        ' into RGB as soon as it is found.
        ReadDXFColors()
        Try
            myReader = New System.IO.StreamReader(myFile)
        Catch ex As Exception
            MsgBox(ex.ToString)
            Return False
        End Try

        Try
            Do Until myReader.EndOfStream
                ' Looks for the next LAYER line. Because And binds before Or, the test jumps ahead
                ' when ENDTAB is seen after at least one layer was stored, or when ENTITIES is
                ' seen at any time. An ENDTAB seen before any coloured layer is passed over.
                Do Until myLine = "LAYER"
                    If myReader.EndOfStream Then GoTo badExit
                    myLine = myReader.ReadLine
                    If DXFLayers.Count > 0 And myLine = "ENDTAB" Or myLine = "ENTITIES" Then GoTo layerExit
                Loop
                If myReader.EndOfStream Then GoTo badExit
                ' The line right after LAYER is skipped, and the one after that is taken as the
                ' layer name.
                myLine = myReader.ReadLine
                If myReader.EndOfStream Then GoTo badExit
                myLayerName = myReader.ReadLine
                ' Reads group code and value pairs until code 0, which starts the next table
                ' entry; the LAYER search above then finds that entry's name line. A 102 group is
                ' skipped line by line up to its closing brace.
                Do
                    Try
                        myCode = Trim(myReader.ReadLine)
                        If myCode = "0" Then
                            Exit Do
                        ElseIf myCode = "102" Then
                            Do
                                If myReader.EndOfStream Then GoTo badExit
                                myLine = myReader.ReadLine
                            Loop Until myLine = "}"
                        Else
                            myValue = Trim(myReader.ReadLine)
                        End If
                    Catch ex As Exception
                        GoTo badExit
                    End Try
                    ' Only code 62 stores a layer, so a layer without a colour code is never
                    ' stored and lines on it get no layer colour. CDbl throws on a code that is
                    ' not a number, which ends the layer stage through the empty Catch below and
                    ' moves on to the entities.
                    If CDbl(myCode) = 62 Then
                        myColor = CInt(myValue)
                        myColor = DXFColorToRGB(myColor)
                        myLayer = New DXFLayer(myLayerName, myColor)
                        DXFLayers.Add(myLayer)
                    End If
                Loop
            Loop
        Catch ex As Exception

        End Try
' Reached from the ENDTAB or ENTITIES test, from any error in the layer stage, or after the layer
' loop ends.
layerExit:

        Try
            ' If the jump came from the ENTITIES test, this loop does not run; otherwise lines are
            ' skipped until the section starts.
            Do Until myLine = "ENTITIES"
                If myReader.EndOfStream Then GoTo badExit
                myLine = myReader.ReadLine
            Loop

            Do Until myReader.EndOfStream
                myLine = myReader.ReadLine
                ' Scans for a line equal to one of the five handled entity names. Every other
                ' entity, and all of its groups, is passed over.
                Do Until myReader.EndOfStream OrElse (myLine = "POINT" Or myLine = "LINE" Or myLine = "POLYLINE" Or myLine = "LWPOLYLINE" Or myLine = "3DFACE")
                    myLine = myReader.ReadLine
                Loop
                If myLine = "POINT" Then
                    myEntityType = myLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    ' The 10, 20 and 30 groups must follow one another: each value is read and the
                    ' code line after it is skipped. Val reads only a leading number with a period
                    ' as decimal mark, and text it cannot read gives 0.
                    Do Until Trim(myLine) = "10"
                        If myReader.EndOfStream Then GoTo badExit
                        myLine = myReader.ReadLine
                    Loop
                    myPt = New clsPoint3d
                    ' Each Exit Do here leaves the whole entity loop, so a point cut off by the
                    ' end of the file is not stored.
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myPt.x = Val(myLine)
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myPt.y = Val(myLine)
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myPt.z = Val(myLine)
                    DXFPoints3d.Add(myPt)


                ElseIf UCase(myLine) = "LINE" Then
                    myEntityType = myLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine = New clsDXFLine
                    ' Group 8 carries the layer name. If several stored layers share that name,
                    ' the last one's colour is kept, since the loop does not stop at a match.
                    Do Until Trim(myLine) = "8"
                        If myReader.EndOfStream Then GoTo badExit
                        myLine = myReader.ReadLine
                    Loop
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.Layer = myLine
                    For i = 0 To DXFLayers.Count - 1
                        If DXFLayers(i).Name = myCurLine.Layer Then
                            myCurLine.Color = DXFLayers(i).Color
                        End If
                    Next
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    ' A colour group is seen only when it comes right after the layer name;
                    ' anywhere else, the search for group 10 passes over it. Index 0 is read as
                    ' 255.
                    If Trim(myLine) = "62" Then
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        myColor = CInt(myLine)
                        If myColor = 0 Then myColor = 255
                        ' The line's own colour replaces its layer's, except 256 (by layer).
                        If myColor <> 256 Then myCurLine.Color = Drawing.Color.FromArgb(DXFColorToRGB(myColor))
                    End If

                    ' The start point comes from 10/20/30 and the end point from the 11/21/31
                    ' groups after it, skipping each code line. All six groups must come in that
                    ' order.
                    Do Until Trim(myLine) = "10"
                        If myReader.EndOfStream Then GoTo badExit
                        myLine = myReader.ReadLine
                    Loop
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.X1 = Val(myLine)
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.Y1 = Val(myLine)
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.Z1 = Val(myLine)
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.X2 = Val(myLine)
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.Y2 = Val(myLine)
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.Z2 = Val(myLine)
                    DXFLines3d.Add(myCurLine)


                ElseIf UCase(myLine) = "POLYLINE" Or UCase(myLine) = "LWPOLYLINE" Then
                    ' For POLYLINE the vertices follow as VERTEX entities up to SEQEND. For
                    ' LWPOLYLINE, group 90 gives the vertex count and the 10/20 pairs follow
                    ' inline.
                    myEntityType = myLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine = New clsDXFLine
                    Do Until Trim(myLine) = "8"
                        If myReader.EndOfStream Then GoTo badExit
                        myLine = myReader.ReadLine
                    Loop
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    myCurLine.Layer = myLine
                    For i = 0 To DXFLayers.Count - 1
                        If DXFLayers(i).Name = myCurLine.Layer Then
                            myCurLine.Color = DXFLayers(i).Color
                        End If
                    Next
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    If Trim(myLine) = "62" Then
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        myColor = CInt(myLine)
                        If myColor = 0 Then myColor = 255
                    End If

                    ' And binds before Or, so this reads as: for POLYLINE skip to VERTEX, for
                    ' LWPOLYLINE skip to group 90. Exit Do here leaves only this search.
                    Do While myEntityType = "POLYLINE" And Trim(myLine) <> "VERTEX" Or myEntityType = "LWPOLYLINE" And Trim(myLine) <> "90"
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                    Loop
                    If myEntityType = "POLYLINE" Then
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                    End If
                    ' numPts later ends an LWPOLYLINE once that many vertices are stored.
                    If myEntityType = "LWPOLYLINE" Then
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        numPts = CInt(myLine)
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                    End If
                    myVert.Clear()
                    Do
                        ' Lines are read two at a time so that only code lines are tested against
                        ' 10, keeping code and value in step.
                        Do Until Trim(myLine) = "10"
                            If myReader.EndOfStream Then GoTo addFace
                            myLine = myReader.ReadLine
                            If myReader.EndOfStream Then GoTo addFace
                            myLine = myReader.ReadLine
                        Loop
                        ' Reads x and y. If the next code is 10 again, another 2D vertex follows
                        ' at once, so the point is stored with no z read and the loop repeats.
                        ' Example with numPts = 3 and groups 10,20,10,20,10,20,0: the first two
                        ' points are stored here, and the third leaves on code 0 and is stored
                        ' below, bringing the count to 3.
                        Do
                            myPt = New clsPoint3d
                            If myReader.EndOfStream Then GoTo addFace
                            myLine = myReader.ReadLine
                            myPt.x = Val(myLine)
                            If myReader.EndOfStream Then GoTo addFace
                            myLine = myReader.ReadLine
                            If myReader.EndOfStream Then GoTo addFace
                            myLine = myReader.ReadLine
                            myPt.y = Val(myLine)
                            If myReader.EndOfStream Then GoTo addFace
                            myLine = myReader.ReadLine
                            If Trim(myLine) <> "10" Then Exit Do
                            myVert.Add(myPt)
                        Loop
                        ' Code 30, as in a POLYLINE VERTEX, gives the z; any other code leaves z
                        ' unread. A code line that is not a number makes CDbl throw, and the
                        ' import then fails through the Catch below.
                        If CDbl(Trim(myLine)) = 30 Then
                            If myReader.EndOfStream Then Exit Do
                            myLine = myReader.ReadLine
                            myPt.z = Val(myLine)
                        End If

                        myVert.Add(myPt)
                        If myEntityType = "LWPOLYLINE" And myVert.Count >= numPts Then Exit Do

                        If myReader.EndOfStream Then Exit Do
                        ' For POLYLINE this moves on to the next VERTEX. SEQEND or the end of the
                        ' file finishes the face.
                        Do Until Trim(myLine) = "VERTEX"
                            If myReader.EndOfStream Then GoTo addFace
                            If myLine = "SEQEND" Then GoTo addFace
                            myLine = myReader.ReadLine
                        Loop

                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                    Loop

' Every polyline becomes one face, turned to model axes as (x, z, -y). For example, a DXF vertex
' (10, 20, 5) is stored as (10, 5, -20).
addFace:
                    Faces3D.Add(New clsSketch3d)
                    For i = 0 To myVert.Count - 1
                        Faces3D(Faces3D.Count - 1).AddPoint(New clsPoint3d(myVert(i).x, myVert(i).z, -myVert(i).y))
                    Next


                ElseIf UCase(myLine) = "3DFACE" Then
                    myEntityType = myLine
                    If myReader.EndOfStream Then Exit Do
                    myLine = myReader.ReadLine
                    ' Corners are read as x, y, z triples, skipping each code line. After each
                    ' triple, the next code decides whether another corner follows.
                    Do Until Trim(myLine) = "10"
                        If myReader.EndOfStream Then GoTo badExit
                        myLine = myReader.ReadLine
                    Loop
                    myVert.Clear()
                    Do
                        myPt = New clsPoint3d
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        myPt.x = Val(myLine)
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        myPt.y = Val(myLine)
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        myPt.z = Val(myLine)
                        myVert.Add(myPt)
                        If myReader.EndOfStream Then Exit Do
                        myLine = myReader.ReadLine
                        ' The edge flags (70), or the next entity (0) where they are left out, end
                        ' the corner list.
                        If Trim(myLine) = "70" Or Trim(myLine) = "0" Then Exit Do
                        If myReader.EndOfStream Then Exit Do

                    Loop
                    Faces3D.Add(New clsSketch3d)
                    ' A last corner that repeats the first or the third, as in a triangle, is left
                    ' out of the face. Four distinct corners all go in.
                    If myVert.Count = 4 AndAlso (myVert(3) = myVert(0) Or myVert(3) = myVert(2)) Then myVert.RemoveAt(3)
                    For i = 0 To myVert.Count - 1
                        Faces3D(Faces3D.Count - 1).AddPoint(New clsPoint3d(myVert(i).x, myVert(i).z, -myVert(i).y))
                    Next

                End If
            Loop
        Catch ex As Exception
            ' An error in the entity stage shows the exception text and returns False. The lists
            ' keep whatever was read before the error.
            MsgBox(ex.ToString)
            myReader.Close()
            Return False
        End Try

' Reached by a jump at an early end of file, or by falling through after the entity loop; both
' cases report success.
badExit:
        myReader.Close()
        Return True
    End Function

    ''' <summary>
    ''' Holds a layer name with its colour. inCol is a packed ARGB value, as DXFColorToRGB returns,
    ''' turned back into a Color.
    ''' </summary>
    Private Class DXFLayer
        Friend Name As String
        Friend Color As System.Drawing.Color
        Friend Sub New(ByVal inName As String, ByVal inCol As Integer)
            Me.Name = inName
            Me.Color = Drawing.Color.FromArgb(inCol)
        End Sub


    End Class

    ''' <summary>
    ''' One palette row: a colour index i with its red, green and blue parts.
    ''' </summary>
    Private Class DXFColor
        Friend i As Integer
        Friend r As Integer
        Friend g As Integer
        Friend b As Integer
        Friend Sub New(ByVal inI As Integer, ByVal inR As Integer, ByVal inG As Integer, ByVal inB As Integer)
            Me.i = inI
            Me.r = inR
            Me.g = inG
            Me.b = inB
        End Sub
        ''' <summary>
        ''' Packs r, g and b with full alpha into one ARGB integer. Each part must be 0 to 255 or
        ''' FromArgb throws, and this happens at lookup time, not when the table is read.
        ''' </summary>
        Public ReadOnly Property ColorRGB() As Integer
        Get
            Return System.Drawing.Color.FromArgb(r, g, b).ToArgb
        End Get
    End Property

    End Class

    ''' <summary>
    ''' A linear search returns the first entry whose index matches, so a duplicate index later in
    ''' DXFColors.txt is never used. Any index not in the table gives opaque white, and so does
    ''' every index when the table is empty.
    ''' </summary>
    Private Function DXFColorToRGB(myCol As Integer) As Integer
        Dim i As Integer
        For i = 0 To DXFColors.Count - 1
            If DXFColors(i).i = myCol Then
                Return DXFColors(i).ColorRGB
            End If
        Next
        Return System.Drawing.Color.White.ToArgb
    End Function

    ''' <summary>
    ''' Refills DXFColors from DXFColors.txt under myAppPath. A missing file leaves the table empty,
    ''' and an error while reading stops quietly, keeping the rows read so far.
    ''' </summary>
    Private Sub ReadDXFColors()
        DXFColors.Clear()
        If System.IO.File.Exists(myAppPath & "DXFColors.txt") Then
            Try
                Dim myReader As System.IO.StreamReader
                myReader = New System.IO.StreamReader(myAppPath & "DXFColors.txt")
                Do Until myReader.EndOfStream
                    Dim myLine As String = myReader.ReadLine
                    Dim myValues() As String
                    ' Each line holds "index,r,g,b". Lines with any other field count, or with a
                    ' field that is not a number, are skipped.
                    myValues = Split(myLine, ",")
                    ' Example: "1,255,0,0" stores index 1 with r = 255, g = 0, b = 0, while
                    ' "1,255,0" has three fields and is skipped. CInt rounds a field such as 2.5
                    ' to the nearest even whole number.
                    If UBound(myValues) = 3 AndAlso Array.TrueForAll(myValues, Function(v) IsNumeric(v)) Then
                        DXFColors.Add(New DXFColor(CInt(myValues(0)), CInt(myValues(1)), CInt(myValues(2)), CInt(myValues(3))))
                    End If
                Loop
                myReader.Close()
            Catch ex As Exception

            End Try
        End If

    End Sub


End Module
