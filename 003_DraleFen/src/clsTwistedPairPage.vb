' Builds and drives the SolidWorks PropertyManager page for a twisted pair. The page has three
' face selection boxes (optional start, main, optional end), two checkboxes and three length
' number boxes. Init must run before Show; it creates the page with a clsPropManager handler that
' is given a reference back to this instance. SelectFace1 and SelectFace2 adjust the sizing boxes
' from the picked geometry. CheckValues copies the selections and box values into private fields,
' and PressOK passes only those fields to CreateTwistedPair, so it uses whatever the last
' successful CheckValues stored. The page uses the shared swApp, selMgr, myMathUtil and myAppPath.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Public Class clsTwistedPairPage
    ''' <summary>
    ''' Stays Nothing until Init runs, so Show needs Init first.
    ''' </summary>
    Public myPage As PropertyManagerPage2
    Private myHandler As clsPropManager
    ''' <summary>
    ''' Init sets this to False, and nothing else in this class changes it.
    ''' </summary>
    Public isReady As Boolean
    Private myGroup1 As PropertyManagerPageGroup
    Private myGroup2 As PropertyManagerPageGroup
    ''' <summary>
    ''' Reused to reach the generic control interface of each selection box, so that its picture
    ''' label can be set.
    ''' </summary>
    Private myCtrl As PropertyManagerPageControl
    Public mySelSegBox1 As PropertyManagerPageSelectionbox
    Public mySelFaceBox As PropertyManagerPageSelectionbox
    Public mySelSegBox2 As PropertyManagerPageSelectionbox
    Public myOffsetBox As PropertyManagerPageCheckbox
    Public myHideCableBox As PropertyManagerPageCheckbox
    Public myDiameterBox As PropertyManagerPageNumberbox
    Public myRadiusBox As PropertyManagerPageNumberbox
    Public myLengthBox As PropertyManagerPageNumberbox

    ''' <summary>
    ''' Filled by CheckValues and read by PressOK; the three lists hold faces resolved from the
    ''' selection boxes.
    ''' </summary>
    Private myStartFaces As New List(Of Face2)
    Private myMainFaces As New List(Of Face2)
    Private myEndFaces As New List(Of Face2)
    ''' <summary>
    ''' A snapshot of the controls taken by CheckValues. myHideCable's initial False also seeds the
    ''' Hide Cable checkbox in Init.
    ''' </summary>
    Private myOffset As Boolean = False
    Private myHideCable As Boolean = False
    Private myDiameter As Double
    Private myRadius As Double
    Private myLength As Double

    Public Sub Init()
        isReady = False
        Dim options1 As Integer
        Dim options2 As Integer
        ' options2 is passed as the status argument of CreatePropertyManagerPage, and is then
        ' reused for each control's options.
        options1 = swPropertyManagerPageOptions_e.swPropertyManagerOptions_OkayButton Or swPropertyManagerPageOptions_e.swPropertyManagerOptions_CancelButton
        myHandler = New clsPropManager
        ' The handler gets its back reference before the page exists, so page events can reach
        ' this instance.
        myHandler.myTwistedPairPage = Me

        'Create the PropertyManagerPage. The PropertyManagerPage displays the group boxes and controls.
        myPage = swApp.CreatePropertyManagerPage("Twisted Pair", options1, myHandler, options2)

        'First dialog - Selections
        options1 = swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded Or swAddGroupBoxOptions_e.swGroupBoxOptions_Visible
        myGroup1 = myPage.AddGroupBox(myTPGroup1ID, "Selections", options1)

        'Start segment
        options1 = swPropertyManagerPageControlType_e.swControlType_Selectionbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        mySelSegBox1 = myGroup1.AddControl(myTPSelection1, options1, "Optional start segment", 0, options2, "Pick a face to start the wire along.")

        If Not mySelSegBox1 Is Nothing Then
            Dim intList(0) As Integer
            ' A one-entry filter limits picks to faces.
            intList(0) = swSelectType_e.swSelFACES
            mySelSegBox1.SetSelectionFilters(intList)
            ' Allows several faces per box, which the later loops over ItemCount rely on.
            mySelSegBox1.SingleEntityOnly = False
            myCtrl = mySelSegBox1
            myCtrl.SetPictureLabelByName(myAppPath + "StartSegment.bmp", myAppPath + "StartSegmentMask.bmp")
            ' Five times the default height, so several picked faces stay visible.
            mySelSegBox1.Height *= 5
        End If

        'Main segment
        options1 = swPropertyManagerPageControlType_e.swControlType_Selectionbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        mySelFaceBox = myGroup1.AddControl(myTPSelection2, options1, "Main twisted segment", 0, options2, "Pick a face to twist the wire around.")

        If Not mySelFaceBox Is Nothing Then
            Dim intList(0) As Integer
            intList(0) = swSelectType_e.swSelFACES
            mySelFaceBox.SetSelectionFilters(intList)
            mySelFaceBox.SingleEntityOnly = False
            myCtrl = mySelFaceBox
            myCtrl.SetPictureLabelByName(myAppPath + "MainSegment.bmp", myAppPath + "MainSegmentMask.bmp")
            mySelFaceBox.Height *= 5
        End If

        'End segment
        options1 = swPropertyManagerPageControlType_e.swControlType_Selectionbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        mySelSegBox2 = myGroup1.AddControl(myTPSelection3, options1, "Optional end segment", 0, options2, "Pick a face to finish the wire along.")

        If Not mySelSegBox2 Is Nothing Then
            Dim intList(0) As Integer
            intList(0) = swSelectType_e.swSelFACES
            mySelSegBox2.SetSelectionFilters(intList)
            mySelSegBox2.SingleEntityOnly = False
            myCtrl = mySelSegBox2
            myCtrl.SetPictureLabelByName(myAppPath + "EndSegment.bmp", myAppPath + "EndSegmentMask.bmp")
            mySelSegBox2.Height *= 5
        End If

        'Offset
        options1 = swPropertyManagerPageControlType_e.swControlType_Checkbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        myOffsetBox = myGroup1.AddControl(myTPOffsetID, options1, "Offset Twist", 0, options2, "Offset twist by 180 degrees around the main wire segment.")

        If Not myOffsetBox Is Nothing Then
            ' The offset state comes from the shared nextTPOffset, while Hide Cable starts from
            ' this instance's field.
            myOffsetBox.Checked = nextTPOffset
        End If

        'Hide cable
        options1 = swPropertyManagerPageControlType_e.swControlType_Checkbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        myHideCableBox = myGroup1.AddControl(myTPHideCableID, options1, "Hide Cable", 0, options2, "Hide the selected cable and exclude from BOM.")

        If Not myHideCableBox Is Nothing Then
            myHideCableBox.Checked = myHideCable
        End If

        '"Second dialog" - Sizing settings
        options1 = swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded Or swAddGroupBoxOptions_e.swGroupBoxOptions_Visible
        myGroup2 = myPage.AddGroupBox(myTPGroup2ID, "Sizes", options1)

        'Twisted pair diameter
        options1 = swPropertyManagerPageControlType_e.swControlType_Numberbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        myDiameterBox = myGroup2.AddControl(myTPDiameterID, options1, "Twisted Pair Diameter", 0, options2, "Diameter of the helix swept along by the wire.")

        If Not myDiameterBox Is Nothing Then
            ' API lengths are in metres: the range is 0.1 mm to 1 m inclusive with 1 mm steps, and
            ' the default is 5 mm.
            myDiameterBox.SetRange2(swNumberboxUnitType_e.swNumberBoxUnitType_Length, 0.0001, 1, True, 0.001, 0.01, 0.0001)
            myDiameterBox.Value = 0.005
        End If

        'Wire diameter
        options1 = swPropertyManagerPageControlType_e.swControlType_Numberbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        myRadiusBox = myGroup2.AddControl(myTPRadiusID, options1, "Wire Diameter", 0, options2, "Wire Diameter.")

        ' Its value goes to myRadius and then to the sixth argument of CreateTwistedPair.
        If Not myRadiusBox Is Nothing Then
            myRadiusBox.SetRange2(swNumberboxUnitType_e.swNumberBoxUnitType_Length, 0.0001, 1, True, 0.001, 0.01, 0.0001)
            myRadiusBox.Value = 0.002
        End If

        'Twist length
        options1 = swPropertyManagerPageControlType_e.swControlType_Numberbox
        options2 = swAddControlOptions_e.swControlOptions_Visible Or swAddControlOptions_e.swControlOptions_Enabled
        myLengthBox = myGroup2.AddControl(myTPLengthID, options1, "Twist Length", 0, options2, "Length of one twist (max 100 turns)")

        If Not myLengthBox Is Nothing Then
            ' The minimum here is 10 mm; SelectFace2 later replaces the range using the main path
            ' length.
            myLengthBox.SetRange2(swNumberboxUnitType_e.swNumberBoxUnitType_Length, 0.01, 1, True, 0.001, 0.01, 0.0001)
            myLengthBox.Value = 0.05
        End If

        'Start with the main segment selection box active
        mySelFaceBox.SetSelectionFocus()
    End Sub

    Public Sub Show()
        myPage.Show()
    End Sub

    ''' <summary>
    ''' Returns False only when no main face is picked; myStartFaces is already rebuilt by then, while
    ''' myEndFaces, the flags and the sizes keep their earlier values.
    ''' </summary>
    Public Function CheckValues() As Boolean
        Dim i As Integer
        myStartFaces.Clear()
        For i = 1 To mySelSegBox1.ItemCount
            ' SelectionIndex is zero-based, hence i - 1. A mark of -1 accepts a selection with any
            ' mark.
            myStartFaces.Add(CType(selMgr.GetSelectedObject6(mySelSegBox1.SelectionIndex(i - 1), -1), Face2))
        Next

        myMainFaces.Clear()
        If mySelFaceBox.ItemCount = 0 Then
            ' Returning here leaves myMainFaces empty and skips the end faces, flags and sizes.
            Return False
        Else

            For i = 1 To mySelFaceBox.ItemCount
                myMainFaces.Add(CType(selMgr.GetSelectedObject6(mySelFaceBox.SelectionIndex(i - 1), -1), Face2))
            Next
        End If

        myEndFaces.Clear()
        For i = 1 To mySelSegBox2.ItemCount
            myEndFaces.Add(CType(selMgr.GetSelectedObject6(mySelSegBox2.SelectionIndex(i - 1), -1), Face2))
        Next

        myOffset = myOffsetBox.Checked
        myHideCable = myHideCableBox.Checked

        myDiameter = myDiameterBox.Value
        myRadius = myRadiusBox.Value
        myLength = myLengthBox.Value
        Return True
    End Function

    ''' <summary>
    ''' Only the first start face is measured. Its diameter sets the pair diameter and half of it
    ''' the wire box, e.g. 6 mm gives 6 mm and 3 mm; a zero length leaves both boxes alone.
    ''' </summary>
    Public Function SelectFace1() As Boolean
        If mySelSegBox1.ItemCount = 0 Then Return False
        If mySelSegBox1.ItemCount >= 1 Then
            Dim myFace As Face2 = selMgr.GetSelectedObject6(mySelSegBox1.SelectionIndex(0), -1)
            ' A fresh transform is passed for each call.
            Dim tmpXform As MathTransform = myMathUtil.CreateTransform(Nothing)
            Dim pathLength As Double
            Dim faceDiameter As Double
            ' Only faceDiameter is used after the call; pathLength is ignored.
            GetSplinePointsAlongSweptSurface(myFace, tmpXform, pathLength, True, faceDiameter, True)

            If Not IsSameDbl(faceDiameter, 0, 0) Then
                myRadiusBox.Value = faceDiameter / 2
                myDiameterBox.Value = faceDiameter
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sums the path length of every main face. It then limits the twist length to at most 100
    ''' twists and to no more than the total, and sets the box range to total/100 through total. For
    ''' a 2 m total and a 10 mm box value: numSegs = min(100, 200) = 100, segLimit = 20 mm, and the
    ''' box becomes 20 mm. For 0.3 m and 50 mm: numSegs = 6, segLimit = 50 mm, so nothing changes
    ''' and the range becomes 3 mm to 0.3 m.
    ''' </summary>
    Public Function SelectFace2() As Boolean
        If mySelFaceBox.ItemCount = 0 Then Return False

        Dim myFace As Face2
        Dim tmpXform As MathTransform
        Dim totalLength As Double = 0
        Dim lineLength As Double
        Dim segLimit As Double
        Dim segLength As Double
        Dim numSegs As Integer
        Dim i As Integer

        For i = 1 To mySelFaceBox.ItemCount
            myFace = selMgr.GetSelectedObject6(mySelFaceBox.SelectionIndex(i - 1), -1)
            tmpXform = myMathUtil.CreateTransform(Nothing)
            ' lineLength receives this face's path length; the flags differ from the call in
            ' SelectFace1.
            GetSplinePointsAlongSweptSurface(myFace, tmpXform, lineLength, False, 0, False)
            totalLength += lineLength
        Next

        If Not IsSameDbl(totalLength, 0, 0) Then
            ' Read once; each check below compares this original value, not a value just written
            ' back to the box.
            lineLength = myLengthBox.Value
            ' CInt rounds halves to even, so a ratio of 6.5 gives 6 segments.
            numSegs = CInt(Math.Min(100, totalLength / lineLength))
            segLimit = totalLength / numSegs

            If lineLength < segLimit Then
                myLengthBox.Value = segLimit
            End If

            If lineLength > totalLength Then
                myLengthBox.Value = totalLength
            End If

            segLength = totalLength / 100

            If lineLength < segLength Then
                myLengthBox.Value = segLength
            End If

            If lineLength > totalLength Then
                myLengthBox.Value = totalLength
            End If

            ' The lower bound of total/100 is what keeps the count to at most 100 turns.
            myLengthBox.SetRange2(swNumberboxUnitType_e.swNumberBoxUnitType_Length, segLength, totalLength, True, 0.001, 0.01, 0.0001)

        End If
        Return True
    End Function

    Public Function SelectFace3() As Boolean
        ' Only reports whether an end face is picked; it makes no size changes.
        If mySelSegBox2.ItemCount = 0 Then Return False
        Return True
    End Function

    Public Sub PressOK()
        ' Uses the fields from the last CheckValues, not the live control values.
        CreateTwistedPair(myStartFaces, myMainFaces, myEndFaces, myOffset, myDiameter, myRadius, myLength, myHideCable)

    End Sub

End Class
