' Exports the active part to a DXF text file, placing entity records between the contents of a
' header template and a tail template. ExportDXF checks that a part is active, keeps it in Part,
' resets the shared handle counter and runs ProcessBodies, which turns every tessellation triangle
' of the visible solid bodies into a 3DFACE. Each of the other Process routines asks for its own
' file in a save dialog and writes one of these: a sketch's lines, one face's corners, or a body's
' faces. All of them do so through OutputLine or OutputFace, which take the next handle from
' myNextHandle and advance it. Option Compare Text makes string comparisons in this module
' case-insensitive.
Option Compare Text

Imports System.IO
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Public Module mdlExportDXF


    ''' <summary>
    ''' Handle counter shared by OutputLine and OutputFace. Each record writes it in hex and then
    ''' advances it: by 2 for a line and by the corner count for a face.
    ''' </summary>
    Dim myNextHandle As Integer
    ''' <summary>
    ''' The document being exported. Only ExportDXF sets it, so the Process routines, which read its
    ''' path, title and bodies, need ExportDXF to have run first.
    ''' </summary>
    Dim Part As ModelDoc2

    ''' <summary>
    ''' Entry point. It stops with a message when no document is open or the document is not a part,
    ''' and otherwise resets myNextHandle to 186 and runs ProcessBodies. The completion message
    ''' appears only when ProcessBodies returns True, so cancelling the save dialog ends without a
    ''' message.
    ''' </summary>
    Sub ExportDXF()

        'Note: Most of this will be meaningless as it is mostly copied together from other samples
        'just trying different things.
        'Mainly TessTriangles for creating polyface objects.

        myNextHandle = 186

        ' ActiveDoc is Nothing when no document is open, which the next check catches.
        Part = swApp.ActiveDoc

        If Part Is Nothing Then

            swApp.SendMsgToUser2("No active doucment", swMessageBoxIcon_e.swMbStop, swMessageBoxBtn_e.swMbOk)

        Else

            ' This GetType is the SolidWorks document type, not the .NET type. Assemblies and
            ' drawings stop here, which ProcessBodies relies on when it casts Part to PartDoc.
            If Part.GetType <> swDocumentTypes_e.swDocPART Then

                swApp.SendMsgToUser2("Must have a part document active", swMessageBoxIcon_e.swMbStop, swMessageBoxBtn_e.swMbOk)

            Else

                If ProcessBodies() Then

                    swApp.SendMsgToUser2("Export Complete.", swMessageBoxIcon_e.swMbStop, swMessageBoxBtn_e.swMbOk)

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes each straight line of one sketch as a DXF LINE in colour 2. Points of a 2D sketch are
    ''' in sketch space, so they go through the inverse of the model-to-sketch transform into model
    ''' space before the millimetre and axis remap. Points of a 3D sketch are used as they are.
    ''' </summary>
    Private Sub ProcessSketch(ByVal mySketch As Sketch)

        Dim mySFD As New SaveFileDialog
        Dim myDR As DialogResult

        Dim SR As StreamReader
        Dim SW As StreamWriter

        Dim myFile As String
        Dim mySegments As Object
        Dim mySS As SketchSegment

        Dim myLine As SketchLine

        Dim sa1(2) As Double
        Dim sa2(2) As Double

        Dim myStartVar
        Dim myEndVar

        Dim mySP As SketchPoint

        Dim i As Integer

        Dim myTrans As MathTransform = Nothing

        Dim myMath As MathUtility

        myMath = swApp.GetMathUtility

        ' For a 3D sketch myTrans stays Nothing, and the later Is3D checks keep it from being
        ' used.
        If mySketch.Is3D = False Then
            myTrans = mySketch.ModelToSketchTransform
            myTrans = myTrans.Inverse
        End If

        mySFD.Filter = "DXF Files (*.dxf)|*.dxf"

        ' An unsaved part has an empty path name, so the suggested name falls back to the window
        ' title and the starting folder is left at the dialog's default.
        If Part.GetPathName <> "" Then

            mySFD.InitialDirectory = Path.GetDirectoryName(Part.GetPathName)
            mySFD.FileName = Path.GetFileNameWithoutExtension(Part.GetPathName) & ".dxf"

        Else
            mySFD.FileName = Part.GetTitle & ".dxf"
        End If

        myDR = mySFD.ShowDialog

        ' Cancelling or closing the dialog ends the routine here, before any file is touched.
        If myDR <> DialogResult.OK Then
            Return
        End If

        myFile = mySFD.FileName

        ' If the delete fails, a message is shown and execution goes on; the StreamWriter below
        ' then opens the same path with append set to False.
        If File.Exists(myFile) = True Then

            Try
                File.Delete(myFile)
            Catch ex As Exception
                MsgBox("Unable to overwrite file " & myFile)
            End Try

        End If

        SW = New StreamWriter(myFile, False)

        ' myAppPath is joined by plain concatenation, so it must end with a path separator. Every
        ' entity writer starts with its type name and ends with a 0 group code, so the header
        ' template has to end with a 0 group code line.
        SR = New StreamReader(myAppPath & "DXFHeader.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        mySegments = mySketch.GetSketchSegments

        If mySegments Is Nothing = False Then
            ' UBound gives the last index, so n returned segments are walked from 0 to n - 1. When
            ' nothing is returned, the file holds only the header and tail.
            For i = 0 To UBound(mySegments)

                mySS = mySegments(i)
                ' Only lines are written. Arcs, splines and other segments are passed over.
                If mySS.GetType <> swSketchSegments_e.swSketchLINE Then Continue For
                myLine = mySS

                mySP = myLine.GetStartPoint2

                ' A 2D sketch's point is first taken into model space in metres. API lengths are
                ' then multiplied by 1000. With the axis remap, a model point at (0.01, 0.02, 0.03)
                ' becomes (10, -30, 20).
                sa1(0) = mySP.X
                sa1(1) = mySP.Y
                sa1(2) = mySP.Z

                myStartVar = sa1

                If mySketch.Is3D = False Then
                    Dim myMP As MathPoint

                    ' MultiplyTransform returns a new point, so myMP is reassigned rather than
                    ' changed in place.
                    myMP = myMath.CreatePoint(myStartVar)
                    myMP = myMP.MultiplyTransform(myTrans)

                    myStartVar = myMP.ArrayData

                End If

                myStartVar = New Double() {myStartVar(0) * 1000, -myStartVar(2) * 1000, myStartVar(1) * 1000}

                mySP = myLine.GetEndPoint2

                sa2(0) = mySP.X
                sa2(1) = mySP.Y
                sa2(2) = mySP.Z

                myEndVar = sa2

                If mySketch.Is3D = False Then
                    Dim myMP As MathPoint

                    myMP = myMath.CreatePoint(myEndVar)
                    myMP = myMP.MultiplyTransform(myTrans)

                    myEndVar = myMP.ArrayData

                End If

                ' The end point takes the same path as the start point, so both ends of the LINE
                ' share one coordinate system.
                myEndVar = New Double() {myEndVar(0) * 1000, -myEndVar(2) * 1000, myEndVar(1) * 1000}

                OutputLine(SW, myStartVar, myEndVar, 2)

            Next
        End If

        ' The tail is copied after the last entity. Its first line must be a value that can follow
        ' the 0 group code left by the last writer, or by the header when no line was written.
        SR = New StreamReader(myAppPath & "DXFTail.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        SW.Close()

    End Sub

    ''' <summary>
    ''' Writes one LINE as pairs of lines, a group code and then its value: 5 handle, 330 owner
    ''' handle, 100 subclass markers, 8 layer, 62 colour, 10/20/30 start, 11/21/31 end. With the
    ''' counter at 186 the handle is written as BA, and the counter then advances to 188.
    ''' </summary>
    Private Sub OutputLine(ByVal sw As StreamWriter, ByVal sa1 As Object, ByVal sa2 As Object, ByVal myCol As Integer)

        sw.WriteLine("LINE")

        sw.WriteLine("  5")
        sw.WriteLine(myNextHandle.ToString("X"))

        sw.WriteLine("330")
        sw.WriteLine("1F")

        sw.WriteLine("100")
        sw.WriteLine("AcDbEntity")

        sw.WriteLine("  8")
        'MUST BE BROUGHT INTO LAYER 0 FOR LAYER ISOLATION METHOD!!!
        sw.WriteLine("0")

        sw.WriteLine(" 62")
        sw.WriteLine("     " & myCol)

        sw.WriteLine("100")
        sw.WriteLine("AcDbLine")

        sw.WriteLine(" 10")
        ' Doubles are written in the current culture's number format, so the decimal separator
        ' follows the machine's settings.
        sw.WriteLine(sa1(0))
        sw.WriteLine(" 20")
        sw.WriteLine(sa1(1))
        sw.WriteLine(" 30")
        sw.WriteLine(sa1(2))

        sw.WriteLine(" 11")
        sw.WriteLine(sa2(0))
        sw.WriteLine(" 21")
        sw.WriteLine(sa2(1))
        sw.WriteLine(" 31")
        sw.WriteLine(sa2(2))

        sw.WriteLine("  0")

        myNextHandle += 2

    End Sub

    ''' <summary>
    ''' Writes one face as a single 3DFACE. Its corners are the start vertices of its edges, taken
    ''' in edge-list order. A triangle gets its first corner again as the fourth.
    ''' </summary>
    Private Sub ProcessFace(ByVal myFace As Face2)

        Dim mySFD As New SaveFileDialog
        Dim myDR As DialogResult

        Dim SR As StreamReader
        Dim SW As StreamWriter

        Dim myFile As String

        Dim i As Integer

        Dim myVertex As Vertex
        Dim myEdge As Edge

        Dim myEdges
        Dim myPts As Object

        Dim myPoint As clsPoint3d

        Dim myPoints As New List(Of clsPoint3d)

        mySFD.Filter = "DXF Files (*.dxf)|*.dxf"

        If Part.GetPathName <> "" Then

            mySFD.InitialDirectory = Path.GetDirectoryName(Part.GetPathName)
            mySFD.FileName = Path.GetFileNameWithoutExtension(Part.GetPathName) & ".dxf"

        Else
            mySFD.FileName = Part.GetTitle & ".dxf"
        End If

        myDR = mySFD.ShowDialog

        If myDR <> DialogResult.OK Then
            Return
        End If

        myFile = mySFD.FileName

        If File.Exists(myFile) = True Then

            Try
                File.Delete(myFile)
            Catch ex As Exception
                MsgBox("Unable to overwrite file " & myFile)
            End Try

        End If

        SW = New StreamWriter(myFile, False)

        SR = New StreamReader(myAppPath & "DXFHeader.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        ' GetEdges returns the edges of every loop of the face, so the corners of an inner loop
        ' join the same list as the outer ones.
        myEdges = myFace.GetEdges

        For i = 0 To UBound(myEdges)

            myEdge = myEdges(i)
            myVertex = myEdge.GetStartVertex

            ' A closed edge, such as a full circle, has no start vertex and gives no corner.
            If myVertex Is Nothing Then Continue For

            myPoint = New clsPoint3d

            myPts = myVertex.GetPoint

            ' Model Y becomes DXF Z and model Z becomes negated DXF Y, in millimetres; a vertex at
            ' (0.1, 0, 0.05) m becomes (100, -50, 0).
            myPoint.x = myPts(0) * 1000
            myPoint.y = -myPts(2) * 1000
            myPoint.z = myPts(1) * 1000

            myPoints.Add(myPoint)

        Next

        ' Faces with four or more corners are passed on unchanged, and OutputFace writes one group
        ' set for each corner.
        If myPoints.Count = 3 Then myPoints.Add(myPoints(0))

        ' A face without corners, such as a cap bounded by a circle, leaves the drawing empty.
        If myPoints.Count > 0 Then OutputFace(SW, myPoints)

        SR = New StreamReader(myAppPath & "DXFTail.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        SW.Close()

    End Sub

    ''' <summary>
    ''' Writes one 3DFACE on layer FACE_3D in colour 5, with one group set per list entry. Codes are
    ''' built as 10 + i and so on, and the addition happens before the string join, so i = 1 writes
    ''' " 11". Four corners give 10 to 13, 20 to 23 and 30 to 33. The handle advances by the corner
    ''' count: 4 for a closed triangle.
    ''' </summary>
    Private Sub OutputFace(ByVal sw As StreamWriter, ByVal myPts As List(Of clsPoint3d))

        ' Purpose: Writes a 3DFACE entity to the current section.

        Dim i As Integer

        sw.WriteLine("3DFACE")
        sw.WriteLine("  5")
        sw.WriteLine(myNextHandle.ToString("X"))
        sw.WriteLine(" 8")
        sw.WriteLine("FACE_3D")
        sw.WriteLine(" 62")
        sw.WriteLine("5")
        For i = 0 To myPts.Count - 1
            sw.WriteLine(" " & 10 + i)
            sw.WriteLine(myPts(i).x)
            sw.WriteLine(" " & 20 + i)
            sw.WriteLine(myPts(i).y)
            sw.WriteLine(" " & 30 + i)
            sw.WriteLine(myPts(i).z)
        Next

        sw.WriteLine("  70")
        sw.WriteLine("1") '  1  = The first edge of this triangular face is invisible

        sw.WriteLine("  0")

        myNextHandle += myPts.Count

    End Sub
    ''' <summary>
    ''' Writes each planar face of one body as a 3DFACE. A triangle's first corner is repeated at
    ''' the end to close the outline.
    ''' </summary>
    Private Sub ProcessBody(ByVal myBody As Body2)

        Dim mySFD As New SaveFileDialog
        Dim myDR As DialogResult

        Dim SR As StreamReader
        Dim SW As StreamWriter

        Dim myFile As String

        Dim i As Integer
        Dim j As Integer

        Dim myVertex As Vertex
        Dim myEdge As Edge

        Dim myEdges
        Dim myPts As Object

        Dim myPoint As clsPoint3d

        Dim myPoints As New List(Of clsPoint3d)

        Dim myFaces As Object
        Dim myFace As Face2

        Dim mySurface As Surface

        mySFD.Filter = "DXF Files (*.dxf)|*.dxf"

        If Part.GetPathName <> "" Then

            mySFD.InitialDirectory = Path.GetDirectoryName(Part.GetPathName)
            mySFD.FileName = Path.GetFileNameWithoutExtension(Part.GetPathName) & ".dxf"

        Else
            mySFD.FileName = Part.GetTitle & ".dxf"
        End If

        myDR = mySFD.ShowDialog

        If myDR <> DialogResult.OK Then
            Return
        End If

        myFile = mySFD.FileName

        If File.Exists(myFile) = True Then

            Try
                File.Delete(myFile)
            Catch ex As Exception
                MsgBox("Unable to overwrite file " & myFile)
            End Try

        End If

        SW = New StreamWriter(myFile, False)

        SR = New StreamReader(myAppPath & "DXFHeader.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        ' Every face of the body is fetched, but only faces whose surface reports IsPlane are
        ' written below.
        myFaces = myBody.GetFaces

        For j = 0 To UBound(myFaces)

            myFace = myFaces(j)
            mySurface = myFace.GetSurface

            If mySurface.IsPlane = False Then
                Continue For
            End If

            myEdges = myFace.GetEdges

            ' The one list is reused for every face, so it is cleared before the next face's
            ' corners are collected.
            myPoints.Clear()

            For i = 0 To UBound(myEdges)

                myEdge = myEdges(i)
                myVertex = myEdge.GetStartVertex

                ' A closed edge, such as a full circle, has no start vertex and gives no corner.
                If myVertex Is Nothing Then Continue For

                myPoint = New clsPoint3d

                myPts = myVertex.GetPoint

                myPoint.x = myPts(0) * 1000
                myPoint.y = -myPts(2) * 1000
                myPoint.z = myPts(1) * 1000

                myPoints.Add(myPoint)

            Next

            ' A face without corners, such as a cap bounded by a circle, is not written.
            If myPoints.Count = 0 Then Continue For

            'The points must be closed for the blue plugin to work. A 3DFACE holds four corners,
            ' so only a triangle gets its first corner again.
            If myPoints.Count = 3 Then myPoints.Add(myPoints(0))

            ' The same writer and handle counter serve every face, so the handles keep rising
            ' through the file.
            OutputFace(SW, myPoints)

        Next

        SR = New StreamReader(myAppPath & "DXFTail.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        SW.Close()

    End Sub

    ''' <summary>
    ''' Writes one 3DFACE for each tessellation triangle of each face of one body. It uses the same
    ''' axis remap as ProcessBodies, but writes coordinates in the API's metres, without the factor
    ''' of 1000.
    ''' </summary>
    Private Sub ProcessBody2(ByVal myBody As Body2)

        Dim mySFD As New SaveFileDialog
        Dim myDR As DialogResult

        Dim SR As StreamReader
        Dim SW As StreamWriter

        Dim myFile As String

        Dim i As Integer
        Dim j As Integer

        Dim myFaces
        Dim myFace As Face2

        Dim myArray

        Dim myPoint As clsPoint3d

        Dim myPoints As New List(Of clsPoint3d)

        Dim myMax As Integer


        mySFD.Filter = "DXF Files (*.dxf)|*.dxf"

        If Part.GetPathName <> "" Then

            mySFD.InitialDirectory = Path.GetDirectoryName(Part.GetPathName)
            mySFD.FileName = Path.GetFileNameWithoutExtension(Part.GetPathName) & ".dxf"

        Else
            mySFD.FileName = Part.GetTitle & ".dxf"
        End If

        myDR = mySFD.ShowDialog

        If myDR <> DialogResult.OK Then
            Return
        End If

        myFile = mySFD.FileName

        If File.Exists(myFile) = True Then

            Try
                File.Delete(myFile)
            Catch ex As Exception
                MsgBox("Unable to overwrite file " & myFile)
            End Try

        End If

        SW = New StreamWriter(myFile, False)

        SR = New StreamReader(myAppPath & "DXFHeader.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        myFaces = myBody.GetFaces

        For j = 0 To UBound(myFaces)

            myFace = myFaces(j)

            myArray = myFace.GetTessTriangles(False)

            'This returns X,Y,Z - X,Y,Z - X,Y,Z continuing until whole face is done. (N of coords = N of Triangles * 9
            If myArray Is Nothing = False Then
                ' An empty result from the COM call can arrive as DBNull instead of Nothing, so
                ' both are checked before UBound is taken.
                If IsDBNull(myArray) = False Then

                    myMax = UBound(myArray)

                    i = 0
                    ' The loop steps nine values at a time. With 18 values UBound is 17: i = 0 and
                    ' i = 9 each write a triangle, and i = 18 ends the loop.
                    Do While i < myMax

                        myPoints.Clear()

                        myPoint = New clsPoint3d
                        myPoint.x = myArray(i)
                        myPoint.y = -myArray(i + 2)
                        myPoint.z = myArray(i + 1)
                        myPoints.Add(myPoint)

                        myPoint = New clsPoint3d
                        myPoint.x = myArray(i + 3)
                        myPoint.y = -myArray(i + 5)
                        myPoint.z = myArray(i + 4)
                        myPoints.Add(myPoint)

                        myPoint = New clsPoint3d
                        myPoint.x = myArray(i + 6)
                        myPoint.y = -myArray(i + 8)
                        myPoint.z = myArray(i + 7)
                        myPoints.Add(myPoint)

                        ' The first vertex is added again, so each 3DFACE gets four corners and
                        ' the fourth matches the first.
                        myPoint = New clsPoint3d
                        myPoint.x = myArray(i)
                        myPoint.y = -myArray(i + 2)
                        myPoint.z = myArray(i + 1)
                        myPoints.Add(myPoint)

                        OutputFace(SW, myPoints)
                        i += 9

                    Loop

                End If
            End If

        Next

        SR = New StreamReader(myAppPath & "DXFTail.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        SW.Close()

    End Sub


    ''' <summary>
    ''' Writes every solid body of the part into one file. Each tessellated triangle becomes its own
    ''' 3DFACE. Returns False when the save dialog is cancelled and no file is written.
    ''' </summary>
    Private Function ProcessBodies() As Boolean

        Dim mySFD As New SaveFileDialog
        Dim myDR As DialogResult

        Dim SR As StreamReader
        Dim SW As StreamWriter

        Dim myFile As String

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        Dim myFaces
        Dim myFace As Face2

        Dim myArray

        Dim myPoint As clsPoint3d

        Dim myPoints As New List(Of clsPoint3d)

        Dim myMax As Integer

        Dim myBody As Body2



        mySFD.Filter = "DXF Files (*.dxf)|*.dxf"

        If Part.GetPathName <> "" Then

            mySFD.InitialDirectory = Path.GetDirectoryName(Part.GetPathName)
            mySFD.FileName = Path.GetFileNameWithoutExtension(Part.GetPathName) & ".dxf"

        Else
            mySFD.FileName = Part.GetTitle & ".dxf"
        End If

        myDR = mySFD.ShowDialog

        If myDR <> DialogResult.OK Then
            Return False
        End If

        myFile = mySFD.FileName

        If File.Exists(myFile) = True Then

            Try
                File.Delete(myFile)
            Catch ex As Exception
                MsgBox("Unable to overwrite file " & myFile)
            End Try

        End If

        SW = New StreamWriter(myFile, False)

        SR = New StreamReader(myAppPath & "DXFHeader.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        ' This cast holds because ExportDXF calls this function only for part documents.
        Dim swPart As PartDoc = Part

        Dim myAVBodies

        ' The second argument limits the result to visible bodies, so hidden solid bodies are left
        ' out.
        myAVBodies = swPart.GetBodies2(swBodyType_e.swSolidBody, True)

        ' When the part has no solid bodies, the file gets only the header and tail.
        If myAVBodies Is Nothing Then
            MsgBox("No Bodies Found.")
        Else

            ' All bodies share one writer and the running handle counter, so handles keep rising
            ' from body to body within the file.
            For k = 0 To UBound(myAVBodies)

                myBody = myAVBodies(k)

                myFaces = myBody.GetFaces

                For j = 0 To UBound(myFaces)

                    myFace = myFaces(j)

                    myArray = myFace.GetTessTriangles(False)

                    'This returns X,Y,Z - X,Y,Z - X,Y,Z continuing until whole face is done. (N of coords = N of Triangles * 9
                    If myArray Is Nothing = False Then
                        If IsDBNull(myArray) = False Then

                            ' Each run of nine values is one triangle: x, y and z for each of its
                            ' three vertices in turn.
                            myMax = UBound(myArray)

                            i = 0
                            Do While i < myMax

                                myPoints.Clear()

                                ' Axes are remapped as DXF X = model X, DXF Y = -model Z, DXF Z =
                                ' model Y, in millimetres.
                                myPoint = New clsPoint3d
                                myPoint.x = myArray(i) * 1000
                                myPoint.y = -myArray(i + 2) * 1000
                                myPoint.z = myArray(i + 1) * 1000
                                myPoints.Add(myPoint)

                                myPoint = New clsPoint3d
                                myPoint.x = myArray(i + 3) * 1000
                                myPoint.y = -myArray(i + 5) * 1000
                                myPoint.z = myArray(i + 4) * 1000
                                myPoints.Add(myPoint)

                                myPoint = New clsPoint3d
                                myPoint.x = myArray(i + 6) * 1000
                                myPoint.y = -myArray(i + 8) * 1000
                                myPoint.z = myArray(i + 7) * 1000
                                myPoints.Add(myPoint)

                                myPoint = New clsPoint3d
                                myPoint.x = myArray(i) * 1000
                                myPoint.y = -myArray(i + 2) * 1000
                                myPoint.z = myArray(i + 1) * 1000
                                myPoints.Add(myPoint)

                                ' Each call advances the handle by 4; with the counter at 186, the
                                ' first three triangles get handles BA, BE and C2.
                                OutputFace(SW, myPoints)
                                i += 9

                            Loop

                        End If
                    End If

                Next

            Next

        End If

        SR = New StreamReader(myAppPath & "DXFTail.txt")

        While SR.EndOfStream = False
            SW.WriteLine(SR.ReadLine)
        End While

        SR.Close()

        SW.Close()

        ' True is returned even when no bodies were found, so ExportDXF still shows its completion
        ' message.
        Return True

    End Function


End Module
