' Holds the shared SolidWorks session state and the helpers that read selections and custom
' properties. swApp and myMathUtil must be assigned before any helper runs. InitSldWorks reloads
' Part and selMgr from the active document, and GetLineFromSelection calls it first so each read
' sees the current selection. The geometry helpers use MathUtility transforms to turn selected
' edges or sketch segments into model-space lines and to rotate points. The property helpers find
' names by scanning GetNames, and Option Compare Text makes every such name match ignore case.
Option Compare Text
Imports System.Reflection
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Module mdlSolidWorks
    Public swApp As SolidWorks.Interop.sldworks.SldWorks
    Public Part As ModelDoc2
    Public myPart As PartDoc
    Public myAssy As AssemblyDoc
    Public myDraw As DrawingDoc
    Public myMathUtil As MathUtility
    Public selMgr As SelectionMgr
    Public mySelectData As SelectData
    Public inSelect As Boolean = False
    Public Sub InitSldWorks()
        Part = swApp.ActiveDoc
        If Part Is Nothing Then Exit Sub
        ' Only the field that matches the current document type is assigned; the other two keep
        ' whatever they held before.
        If Part.GetType = swDocumentTypes_e.swDocPART Then
            myPart = Part
        ElseIf Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            myAssy = Part
        ElseIf Part.GetType = swDocumentTypes_e.swDocDRAWING Then
            myDraw = Part
        End If

        selMgr = Part.SelectionManager
    End Sub
    ''' <summary>
    ''' Builds a line from selection index i, using mark -1 so any mark matches. It returns Nothing
    ''' when there is no active document or when the selection is neither an edge nor a sketch
    ''' segment.
    ''' </summary>
    Public Function GetLineFromSelection(ByVal i As Integer, ByVal myReverse As Boolean) As clsLine3d
        Dim myEdge As Edge
        Dim myVertex As Vertex
        Dim myArray(2) As Double
        Dim mySketchSeg As SketchSegment
        Dim myStartPt As SketchPoint
        Dim myEndPt As SketchPoint
        Dim tPt1, tPt2 As Object
        Dim tMathTransform As MathTransform
        Dim myMathPt As MathPoint


        Call InitSldWorks()
        If Part Is Nothing Then Exit Function

        If (selMgr.GetSelectedObjectType3(i, -1) = swSelectType_e.swSelEDGES) Or (selMgr.GetSelectedObjectType3(i, -1) = 51) Then     'Edge or temp edge
            myEdge = selMgr.GetSelectedObject6(i, -1)
            If myEdge Is Nothing Then Exit Function

            ' Vertex coordinates are used as returned, without the sketch-to-model transform
            ' applied in the other branch.
            myVertex = myEdge.GetStartVertex   'get start vertex
            tPt1 = myVertex.GetPoint

            myVertex = myEdge.GetEndVertex    'get end vertex
            tPt2 = myVertex.GetPoint
        Else
            ' Any other selection is taken as a sketch segment; one that is not gives Nothing.
            mySketchSeg = TryCast(selMgr.GetSelectedObject6(i, -1), SketchSegment)
            If mySketchSeg Is Nothing Then Exit Function
            ' The endpoints come back in sketch coordinates, so they must be mapped before they
            ' can be compared with edge geometry.
            myStartPt = CObj(mySketchSeg).GetStartPoint2
            myEndPt = CObj(mySketchSeg).GetEndPoint2

            Dim mySketch As Sketch
            mySketch = mySketchSeg.GetSketch
            'need to convert this point on sketch into model coordinates
            tMathTransform = mySketch.ModelToSketchTransform
            ' ModelToSketchTransform maps model space into sketch space, so its inverse maps
            ' sketch points into model space.
            tMathTransform = tMathTransform.Inverse

            myArray(0) = myStartPt.X
            myArray(1) = myStartPt.Y
            myArray(2) = myStartPt.Z
            ' tPt1 is reassigned to ArrayData before myArray is overwritten with the end point, so
            ' the start coordinates survive this reuse of the array.
            tPt1 = myArray
            myMathPt = myMathUtil.CreatePoint(tPt1)
            myMathPt = myMathPt.MultiplyTransform(tMathTransform)
            tPt1 = myMathPt.ArrayData

            myArray(0) = myEndPt.X
            myArray(1) = myEndPt.Y
            myArray(2) = myEndPt.Z
            tPt2 = myArray
            myMathPt = myMathUtil.CreatePoint(tPt2)
            myMathPt = myMathPt.MultiplyTransform(tMathTransform)
            tPt2 = myMathPt.ArrayData

        End If

        ' For example, a start of (0,0,0) and an end of (10,0,0) give a line from (10,0,0) back to
        ' (0,0,0) when myReverse is True.
        If Not myReverse Then
            Return New clsLine3d(tPt1(0), tPt1(1), tPt1(2), tPt2(0), tPt2(1), tPt2(2))
        Else
            Return New clsLine3d(tPt2(0), tPt2(1), tPt2(2), tPt1(0), tPt1(1), tPt1(2))
        End If

    End Function

    ''' <summary>
    ''' The axis passes through l1.P1, and its direction is l1.Point after normalising. The angle a
    ''' goes straight to CreateTransformRotateAxis, which takes radians.
    ''' </summary>
    Public Function RotateAboutAxis(ByVal p1 As clsPoint3d, ByVal l1 As clsLine3d, ByVal a As Double) As clsPoint3d
        Dim myAxis As clsPoint3d = l1.Point
        Dim myArray As Object
        Dim myVector As MathVector
        Dim myPoint As MathPoint
        Dim myTransform As MathTransform


        myAxis.Normalise()

        myArray = myAxis.SafeArray2
        myVector = myMathUtil.CreateVector(myArray)

        myArray = l1.P1.SafeArray2
        myPoint = myMathUtil.CreatePoint(myArray)

        myTransform = myMathUtil.CreateTransformRotateAxis(myPoint, myVector, a)


        myArray = p1.SafeArray2
        myPoint = myMathUtil.CreatePoint(myArray)
        myPoint = myPoint.MultiplyTransform(myTransform)
        myArray = myPoint.ArrayData
        Return New clsPoint3d(myArray(0), myArray(1), myArray(2))
    End Function
    ''' <summary>
    ''' Gives the resolved value (Get4's second output) read through Val, which parses only leading
    ''' numeric text. For example, "12.5mm" gives 12.5 and "abc" gives 0. It returns False when the
    ''' name is absent or Get4 fails.
    ''' </summary>
    Public Function NumberVariableExists(ByVal myMgr As CustomPropertyManager, ByVal myVar As String, ByRef myVal As Double) As Boolean
        Dim i As Integer
        Dim myRtn As String = ""
        Dim myDrgRtn As String = ""
        Dim myNames As Object

        myNames = myMgr.GetNames
        If myNames Is Nothing Then Return False 'no custom properties
        For i = 0 To UBound(myNames)  'loop through looking for it
            If myNames(i) = myVar Then   'found it
                If myMgr.Get4(myVar, True, myRtn, myDrgRtn) = False Then Return False
                myVal = Val(myDrgRtn)
                Return True
            End If
        Next i
        Return False
    End Function
    ''' <summary>
    ''' Returns the raw text value without the line-break-to-WrapString swap that GetVariable
    ''' applies.
    ''' </summary>
    Public Function VariableExists(ByVal myMgr As CustomPropertyManager, ByVal myVar As String, ByRef myVal As String) As Boolean
        Dim i As Integer
        Dim myRtn As String = ""
        Dim myDrgRtn As String = ""
        Dim myNames As Object

        myNames = myMgr.GetNames
        If myNames Is Nothing Then Return False 'no custom properties
        For i = 0 To UBound(myNames)  'loop through looking for it
            If myNames(i) = myVar Then   'found it
                If myMgr.Get4(myVar, True, myRtn, myDrgRtn) = False Then Return False
                myVal = myRtn
                Return True
            End If
        Next i
        Return False
    End Function
    ''' <summary>
    ''' Each WrapString in the value becomes a real line break before storing, which GetVariable
    ''' reverses. An existing name is overwritten; a new one is added as text.
    ''' </summary>
    Public Sub SetVariable(ByVal myMgr As CustomPropertyManager, ByVal myVar As String, ByVal myVal As String)
        Dim i As Integer
        Dim myNames As Object
        myVal = Replace(myVal, myPropertyOptions.WrapString, vbNewLine)
        myNames = myMgr.GetNames
        If myNames Is Nothing Then  'there is no custom property yet
            Call myMgr.Add2(myVar, swCustomInfoType_e.swCustomInfoText, myVal)
            Exit Sub
        End If
        For i = 0 To UBound(myNames)  'loop through looking for it
            If myNames(i) = myVar Then   'found it
                myMgr.Set(myVar, myVal)
                Exit Sub
            End If
        Next i
        Call myMgr.Add2(myVar, swCustomInfoType_e.swCustomInfoText, myVal)  'if we get to here then the variable must not exist yet
    End Sub
    ''' <summary>
    ''' CStr formats with the current culture, so 2.5 may be stored as "2.5" or "2,5" depending on
    ''' locale settings.
    ''' </summary>
    Public Sub SetNumberVariable(ByVal myMgr As CustomPropertyManager, ByVal myVar As String, ByVal myVal As Double)
        Dim i As Integer
        Dim myNames As Object
        myNames = myMgr.GetNames
        If myNames Is Nothing Then  'there is no custom property yet
            Call myMgr.Add2(myVar, swCustomInfoType_e.swCustomInfoNumber, CStr(myVal))
            Exit Sub
        End If
        For i = 0 To UBound(myNames)  'loop through looking for it
            If myNames(i) = myVar Then   'found it
                myMgr.Set(myVar, CStr(myVal))
                Exit Sub
            End If
        Next i
        Call myMgr.Add2(myVar, swCustomInfoType_e.swCustomInfoNumber, CStr(myVal))  'if we get to here then the variable must not exist yet
    End Sub
    ''' <summary>
    ''' Reads with caching off and returns the raw rather than resolved value, with line breaks
    ''' turned back into WrapString. Both a missing name and an empty property give "".
    ''' </summary>
    Public Function GetVariable(ByVal myMgr As CustomPropertyManager, ByVal myVar As String) As String
        Dim i As Integer
        Dim myRtn As String = ""
        Dim myDrgRtn As String = ""
        Dim myNames As Object
        myNames = myMgr.GetNames
        If myNames Is Nothing Then Return "" 'no custom properties

        For i = 0 To UBound(myNames)  'loop through looking for it
            If myNames(i) = myVar Then   'found it
                myMgr.Get4(myVar, False, myRtn, myDrgRtn)
                Return Replace(myRtn, vbNewLine, myPropertyOptions.WrapString)
            End If
        Next i
        Return ""

    End Function
End Module
