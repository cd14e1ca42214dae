' Builds and runs the SolidWorks PropertyManager page that collects faces and the arc option for
' the pipe-centreline command. Init creates the page with OK and Cancel buttons and passes it a
' clsPropManager that holds a reference back to this instance, so its callbacks can reach the
' page. It then adds one group holding a multi-face selection box and a checkbox, and Show must
' come after Init. CheckValues copies the picked faces into mySelFaces and the checkbox state into
' the shared myPipeUseArcs, and PressOK runs the conversion.
Imports SolidWorks.Interop.sldworks
Imports swConst = SolidWorks.Interop.swconst
Public Class clsPipePage
    Public myPage As PropertyManagerPage2
    Private myHandler As clsPropManager
    Public isReady As Boolean
    Private myGroup1 As PropertyManagerPageGroup
    Private myCtrl As PropertyManagerPageControl
    Public mySelBox As PropertyManagerPageSelectionbox
    Public myUseArcsBox As PropertyManagerPageCheckbox

    Private mySelFaces As New List(Of Face2)

    Private myUseArcs As Boolean
    Public Sub Init()

        Dim controlType As Integer
        Dim alignment As Integer
        Dim options As Integer
        isReady = False
        options = swConst.swPropertyManagerPageOptions_e.swPropertyManagerOptions_OkayButton Or swConst.swPropertyManagerPageOptions_e.swPropertyManagerOptions_CancelButton
        myHandler = New clsPropManager
        myHandler.myPipePage = Me
        myPage = swApp.CreatePropertyManagerPage("Pipe Centreline", options, myHandler, 0)
        ' These option values are separate bit flags, so adding them gives the same result as
        ' combining them with Or.
        options = swConst.swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded +
                  swConst.swAddGroupBoxOptions_e.swGroupBoxOptions_Visible
        myGroup1 = myPage.AddGroupBox(myPipeGroupID, "Selections", options)

        controlType = swConst.swPropertyManagerPageControlType_e.swControlType_Selectionbox
        alignment = 0
        options = swConst.swAddControlOptions_e.swControlOptions_Visible +
                  swConst.swAddControlOptions_e.swControlOptions_Enabled

        mySelBox = myGroup1.AddControl(myPipeSelID, controlType, "Faces to process", alignment, options, "Pick one or more faces to create centrelines along.")
        If Not mySelBox Is Nothing Then
            Dim faceTypes(0) As Integer
            faceTypes(0) = swConst.swSelectType_e.swSelFACES
            mySelBox.SetSelectionFilters(faceTypes)
            mySelBox.SingleEntityOnly = False
            ' The selection box is also held through the general control interface, because that
            ' interface is what sets its picture label.
            myCtrl = mySelBox
            myCtrl.SetStandardPictureLabel(6)
            ' Makes the box five times its default height so several picked faces can be listed at
            ' once.
            mySelBox.Height = mySelBox.Height * 5
        End If

        controlType = swConst.swPropertyManagerPageControlType_e.swControlType_Checkbox
        alignment = 0

        ' Reuses the Visible plus Enabled options already set for the selection box.
        myUseArcsBox = myGroup1.AddControl(myPipeUseArcsID, controlType, "Use Arcs instead of Splines", alignment, options, "Use Arcs instead of Splines.")
        If Not myUseArcsBox Is Nothing Then
            myUseArcsBox.Checked = myPipeUseArcs
        End If

        mySelBox.SetSelectionFocus()

    End Sub

    Public Sub Show()
        myPage.Show()
    End Sub
    Public Function CheckValues() As Boolean
        Dim i As Integer
        ' With no faces picked it returns False and leaves mySelFaces and myPipeUseArcs as they
        ' were.
        If mySelBox.ItemCount = 0 Then Return False
        mySelFaces.Clear()
        For i = 1 To mySelBox.ItemCount
            ' SelectionIndex is zero-based, hence i - 1, and a mark of -1 fetches the object
            ' whatever its selection mark.
            mySelFaces.Add(selMgr.GetSelectedObject6(mySelBox.SelectionIndex(i - 1), -1))
        Next i
        myPipeUseArcs = myUseArcsBox.Checked
        Return True
    End Function

    Public Sub PressOK()
        ConvertSelectedFacesToSketchCentreline()
    End Sub

End Class
