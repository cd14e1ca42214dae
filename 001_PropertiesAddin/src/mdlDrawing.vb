' Fills the title block notes of each sheet in a SolidWorks drawing from the properties of the
' model shown on that sheet and from revision lookups. UpdateAllSheets activates each sheet in
' turn and calls Update_Border. Update_Border opens the referenced model silently, switches the
' shared Part reference between drawing and model to read values, then writes them through
' SetNote. SetNote selects a note by name within the sheet template found by GetTemplateName.
' Option Compare Text makes the string comparisons and InStr searches here case-insensitive.
Option Compare Text

Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Module mdlDrawing

    Public Sub UpdateAllSheets()

        Dim i As Integer
        Dim myActiveSheet As String

        ' Each ActivateSheet in the loop changes the active sheet, so the original name is kept
        ' and reactivated after the last sheet.
        myActiveSheet = Part.GetCurrentSheet.GetName

        Dim vSheetNames As Object

        vSheetNames = Part.GetSheetNames

        For i = 0 To UBound(vSheetNames)
            Part.ActivateSheet(vSheetNames(i))
            Update_Border()
        Next

        Part.ActivateSheet(myActiveSheet)

    End Sub

    Private Sub Update_Border()

        Dim i As Integer
        Dim mySheet As Sheet, myView As View
        Dim myDeveloper As String
        Dim myStatus As String
        Dim myRevision As String
        Dim myDoc As ModelDoc2
        Dim myErrors As Integer, myWarnings As Integer
        Dim myTemp As ModelDoc2
        Dim mDesc As String, mMaterial As String, mFinish As String, mRemarks As String, myProject As String
        Dim myPrefix As String, myModel As String
        Dim myType As Integer

        myPrefix = ""
        ' Part is reset to the active document for each sheet because Update_Border later points
        ' it at the model and back.
        Part = swApp.ActiveDoc
        mySheet = Part.GetCurrentSheet
        ' GetFirstView returns the sheet's own view, so the next view is the first real drawing
        ' view, and its model supplies the properties.
        myView = Part.GetFirstView
        If myView Is Nothing Then Exit Sub
        myView = myView.GetNextView

        If myView Is Nothing Then Exit Sub
        myModel = myView.GetReferencedModelName

        If myModel = "" Then Exit Sub

        myType = swDocumentTypes_e.swDocPART
        ' Any name containing SLDASM opens as an assembly.
        If InStr(UCase(myModel), "SLDASM") Then myType = swDocumentTypes_e.swDocASSEMBLY

        myView.LoadModel()
        ' Visibility is turned off for this document type only around OpenDoc6, so the model opens
        ' without a window, then turned back on.
        swApp.DocumentVisible(False, myType)
        myTemp = swApp.OpenDoc6(myModel, myType, swOpenDocOptions_e.swOpenDocOptions_Silent, "", myErrors, myWarnings)
        swApp.DocumentVisible(True, myType)
        If myTemp Is Nothing Then Exit Sub

        myDoc = Part

        myConfig = myView.ReferencedConfiguration
        myConfig = ""

        Dim myName As String
        Dim mySep As Integer

        myName = myTemp.GetPathName

        ' Keeps only the file name after the last backslash, e.g. "...\Models\Bracket.SLDPRT"
        ' gives "Bracket.SLDPRT"; a path with no backslash ends the update.
        mySep = InStrRev(myName, "\")
        If mySep > 0 Then
            myName = Mid(myName, mySep + 1)
        Else
            Exit Sub
        End If

        Dim myTemplateName As String

        ' Read while Part still refers to the drawing; each "$" becomes a line break so the note
        ' spans several lines.
        mDesc = Replace(GetVariable("Description"), "$", vbCrLf)
        mFinish = Replace(GetVariable("Heat_Treatment/Condition"), "$", vbCrLf)
        mMaterial = Replace(GetVariable("Material"), "$", vbCrLf)
        mRemarks = Replace(GetVariable("Used_On"), "$", vbCrLf)
        myRevision = GetVariable("Revision")

        myTemplateName = GetTemplateName()
        SetNote("Description", mDesc, myTemplateName)
        SetNote("Finish", mFinish, myTemplateName)
        SetNote("Material", mMaterial, myTemplateName)
        SetNote("Used_On", mRemarks, myTemplateName)

        ' Part points at the opened model only for the reads that follow; the prefix comes from
        ' its type, DD for a part and AD for an assembly.
        Part = myTemp

        myDeveloper = GetVariable("Drawn_By")
        Dim myDrawn As String
        myDrawn = GetVariable("Drawn_Date")

        myProject = GetProjectName(GetVariable("Project"))
        myStatus = GetRevisionProperty(myName, myProject, myRevision, "Status")

        If Part.GetType = swDocumentTypes_e.swDocPART Then myPrefix = "DD"
        If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then myPrefix = "AD"

        ' Part must be the drawing again before SetNote, which selects notes through Part.
        Part = myDoc

        Call SetNote("Mod_By", myDeveloper, myTemplateName)
        Call SetNote("Mod_Date", myDrawn, myTemplateName)
        Call SetNote("Prefix", myPrefix, myTemplateName)

        GetRevisions(myName, myProject)

        ' GetRevisions fills the shared myRevisions array; with an upper bound of 0 none of the
        ' signature or revision rows are written.
        i = UBound(myRevisions)
        If i > 0 Then
            GetRevNotes(myName, myProject)

            Call SetNote("Drawn_By", GetInitials(GetCheckedPerson(myName, myProject, "Drawn")), myTemplateName)
            Call SetNote("Drawn_Date", GetCheckedDate(myName, myProject, "Drawn"), myTemplateName)

            Call SetNote("App_By", GetInitials(GetCheckedPerson(myName, myProject, "Approved")), myTemplateName)
            Call SetNote("App_Date", GetCheckedDate(myName, myProject, "Approved"), myTemplateName)

            Call SetNote("Chkd_By", GetInitials(GetCheckedPerson(myName, myProject, "Checked")), myTemplateName)
            Call SetNote("Chkd_Date", GetCheckedDate(myName, myProject, "Checked"), myTemplateName)

            Dim j As Integer

            j = 1
            GetRevNotes(myName, myProject)
            ' Fills at most six rows, newest first: row 1 takes the last index and rows count
            ' down, and index 0 is never written. For example, an upper bound of 8 fills rows 1 to
            ' 6 from indexes 8 down to 3.
            Do While i > 0 And j <= 6
                Call SetNote("Rev" & j, myRevisions(i), myTemplateName)
                Call SetNote("Desc" & j, GetRevisionNote(myName, myProject, myRevisions(i)), myTemplateName)
                ' Row 1 gets its date and initials only when the model's status at the drawing's
                ' Revision value is "Approved"; rows 2 to 6 always get them.
                If j > 1 Or myStatus = "Approved" Then
                    Call SetNote("Date" & j, GetRevisionDate(myName, myProject, myRevisions(i)), myTemplateName)
                    Call SetNote("By" & j, GetInitials(GetRevisionPerson(myName, myProject, myRevisions(i))), myTemplateName)
                Else
                    Call SetNote("Date" & j, "    ", myTemplateName)
                    Call SetNote("By" & j, "    ", myTemplateName)
                End If
                Call SetNote("ECN" & j, GetRevisionProperty(myName, myProject, myRevisions(i), "ECN"), myTemplateName)
                i = i - 1
                j = j + 1
            Loop
        End If

        ' The status banner uses the drawing's own file name and Revision, with the project read
        ' from the model.
        myName = Part.GetPathName()

        mySep = InStrRev(myName, "\")
        If mySep > 0 Then
            myName = Mid(myName, mySep + 1)
        Else
            Exit Sub
        End If

        myRevision = GetVariable("Revision")
        myStatus = GetRevisionProperty(myName, myProject, myRevision, "Status")
        ' Any status other than "Approved", an empty one included, shows the warning with the
        ' status in parentheses.
        If myStatus <> "Approved" Then
            Call SetNote("Status", "NOT APPROVED FOR MANUFACTURE (" & myStatus & ")", myTemplateName)
        Else
            Call SetNote("Status", "    ", myTemplateName)
        End If

        Part.ClearSelection()
        Part.GraphicsRedraw2()

    End Sub

    Public Function GetTemplateName() As String

        Dim mySheet As Sheet
        Dim myFeature As Object, mySubFeat As Object

        mySheet = Part.GetCurrentSheet

        myFeature = Part.FirstFeature

        ' SetNote reads the selection through selMgr, which is only assigned here, so GetTemplateName
        ' has to run before the first SetNote.
        selMgr = Part.SelectionManager

        ' Matches the sheet feature by the current sheet's name, then returns the name of its
        ' first "DrTemplate" subfeature; an empty string comes back when nothing matches.
        Do While Not myFeature Is Nothing
            If myFeature.Name = mySheet.GetName Then
                mySubFeat = myFeature.GetFirstSubFeature
                Do While Not mySubFeat Is Nothing
                    If mySubFeat.GetTypeName = "DrTemplate" Then
                        Return mySubFeat.Name
                    End If
                    mySubFeat = mySubFeat.GetNextSubFeature()
                Loop
            End If
            myFeature = myFeature.GetNextFeature()
        Loop

        Return ""

    End Function

    Private Sub SetNote(ByRef myNote As String, ByRef myVal As String, ByRef myTemplateName As String)

        Dim myObj As Object

        Part.ClearSelection()

        ' The note is addressed as "NoteName@TemplateName"; a note the template lacks selects
        ' nothing and is skipped without error.
        Part.SelectByID(myNote & "@" & myTemplateName, "NOTE", 0, 0, 0)

        If selMgr.GetSelectedObjectCount = 0 Then Exit Sub

        myObj = selMgr.GetSelectedObject3(1)

        ' Text is stored upper-cased; an empty value writes three spaces instead.
        If myVal <> "" Then

            myObj.SetText(UCase(myVal))

        Else

            myObj.SetText("   ")

        End If

        Part.ClearSelection()

    End Sub

    ''' <summary>
    ''' Wraps text at spaces into lines joined by CRLF. For example, "ONE TWO THREE FOUR FIVE SIX"
    ''' (27 chars, nChars 20) gives "ONE TWO THREE FOUR" and "FIVE SIX".
    ''' </summary>
    Private Function FormatDesc(ByRef myDesc As String, Optional ByRef nChars As Integer = 20) As String
        Dim mySpace As Integer
        Dim myNext As Integer
        Dim myStart As String
        Dim myEnd As Integer
        Dim myTemp As String

        FormatDesc = ""

        myTemp = myDesc

        myStart = myTemp
        myEnd = Len(myTemp)

        mySpace = InStr(myTemp, " ")
        ' Stops once no space is left or the remainder fits in nChars.
        Do While mySpace > 0 And myEnd > nChars

            myNext = InStr(mySpace + 1, myTemp, " ")
            ' Advances to the last space at or before position nChars; if the first space is
            ' already past nChars, the first word becomes an over-long line of its own.
            Do While myNext > 0 And myNext <= nChars
                mySpace = myNext
                myNext = InStr(mySpace + 1, myTemp, " ")
            Loop

            ' A space at position 1 is a leading space, which is dropped without adding a line.
            If mySpace > 1 Then
                If FormatDesc <> "" Then FormatDesc = FormatDesc & vbCrLf
                FormatDesc = FormatDesc & Left(myTemp, mySpace - 1)
            End If

            myTemp = Mid(myTemp, mySpace + 1)
            myEnd = Len(myTemp)

            mySpace = InStr(myTemp, " ")

        Loop

        ' The remainder becomes the last line, even when it is longer than nChars but has no space
        ' to break at.
        If myEnd > 0 Then
            If FormatDesc <> "" Then FormatDesc = FormatDesc & vbCrLf
            FormatDesc = FormatDesc & myTemp
        End If

    End Function

End Module
