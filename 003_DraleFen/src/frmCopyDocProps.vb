' Copies document settings from one SolidWorks document to others through the SolidWorks API. When
' the form closes with an OK result, frmCopyDocProps_FormClosing checks the inputs, obtains
' SolidWorks, and opens the source into Part1. It then calls ProcessDoc for one chosen file, or
' for each matching file in a folder. ProcessDoc opens each target into Part2, copies each checked
' group of user preferences by reflecting over the matching enum, and copies custom properties
' through SetVariable. It then rebuilds, saves and closes the target. swApp and Part1 must be set
' before ProcessDoc runs, and SetVariable needs Part2 to be open.
Option Compare Text

Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Reflection

''' <summary>
''' Utility collects user preferences from the source document and writes them to other Solidworks documents.
''' </summary>
Public Class frmCopyDocProps

    ''' <summary>
    ''' Set by frmCopyDocProps_FormClosing through CreateObject; ProcessDoc uses it to open and
    ''' close each target.
    ''' </summary>
    Dim swApp As SldWorks
    ''' <summary>
    ''' Source document, opened once per OK close and read for every target; ProcessDoc also
    ''' compares its path so it never copies onto itself.
    ''' </summary>
    Dim Part1 As ModelDoc2
    ''' <summary>
    ''' Target currently being written; ProcessDoc sets it for one file and clears it after closing,
    ''' and SetVariable writes into it meanwhile.
    ''' </summary>
    Dim Part2 As ModelDoc2

    ''' <summary>
    ''' myType is the document type passed to OpenDoc6; the custom-property step later reuses it for
    ''' each property's type, which leaves the caller's value unchanged because it is passed ByVal.
    ''' </summary>
    Private Sub ProcessDoc(ByVal aFile As String, ByVal myType As Integer)
        ' Copies user properties from one document to another
        ' Part1 is the source document
        ' Part2 is the destination document
        ' aFile is the path to the destination document.

        If aFile = Part1.GetPathName() Then Exit Sub

        ' Holds whichever array the current step iterates: enum values from ListEnumValues, or
        ' custom property names read from the source.
        Dim varEnumValues As Object
        Dim i As Integer, myValue As Integer
        Dim boolVal As Boolean, strVal As String
        Dim swErrors As Integer, swWarnings As Integer
        Dim intVal As Integer
        Dim dValue As Double
        Dim swTextFormat As TextFormat
        Dim stat As Object
        Dim swSourceExt As ModelDocExtension
        Dim swTargetExt As ModelDocExtension

        ' Fetched once because every preference getter reads from the source's extension, while
        ' the setters write to the target's.
        swSourceExt = Part1.Extension

        ' Open the target document
        Part2 = swApp.OpenDoc6(aFile, myType, swOpenDocOptions_e.swOpenDocOptions_Silent, "", swErrors, swWarnings)

        ' A failed open is reported and this file is skipped; the folder loop in FormClosing
        ' carries on with the next file.
        If Part2 Is Nothing Then
            MsgBox("Unable to open document " & aFile)
        Else
            ' Names the target being processed, while lblDoc names the preference group currently
            ' being copied.
            grpStatus.Text = "Processing " & System.IO.Path.GetFileName(aFile)
            swTargetExt = Part2.Extension

            If cString.Checked Then
                lblDoc.Text = "Setting String Options"

                ' Each group follows the same pattern: for every constant of the enum, read the
                ' preference from the source and write it to the target, with no particular
                ' detailing option.
                varEnumValues = ListEnumValues(GetType(swUserPreferenceStringValue_e))
                If Not varEnumValues Is Nothing Then
                    For i = 0 To UBound(varEnumValues)
                        myValue = varEnumValues(i)
                        ' A preference that cannot be read or written throws inside the Try, is
                        ' printed to the debug output, and the loop moves on to the next value.
                        Try
                            strVal = swSourceExt.GetUserPreferenceString(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified)
                            swTargetExt.SetUserPreferenceString(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified, strVal)
                            ' Progress is a percentage of the enum's last index, e.g. i = 5 with
                            ' UBound 20 gives 100*5/20 = 25; Math.Min caps it at 100.
                            pBar1.Value = Math.Min(100, 100 * i / UBound(varEnumValues))
                            ' Lets the form repaint the label and progress bar while the loop runs
                            ' on the UI thread.
                            Application.DoEvents()
                        Catch ex As Exception
                            Debug.Print(ex.ToString)
                        End Try
                    Next i
                End If
            End If

            If cToggle.Checked Then
                lblDoc.Text = "Setting Toggle Options"

                varEnumValues = ListEnumValues(GetType(swUserPreferenceToggle_e))
                If Not varEnumValues Is Nothing Then
                    For i = 0 To UBound(varEnumValues)
                        myValue = varEnumValues(i)
                        Try
                            boolVal = swSourceExt.GetUserPreferenceToggle(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified)
                            swTargetExt.SetUserPreferenceToggle(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified, boolVal)
                            pBar1.Value = Math.Min(100, 100 * i / UBound(varEnumValues))
                            Application.DoEvents()
                        Catch ex As Exception
                            Debug.Print(ex.ToString)
                        End Try
                    Next i
                End If
            End If

            If cInteger.Checked Then
                lblDoc.Text = "Setting Integer Options"

                varEnumValues = ListEnumValues(GetType(swUserPreferenceIntegerValue_e))
                If Not varEnumValues Is Nothing Then
                    For i = 0 To UBound(varEnumValues)
                        myValue = varEnumValues(i)
                        ' This value is excluded from the integer copy; Continue For skips it
                        ' before the Try, so it neither reaches the target nor moves the progress
                        ' bar.
                        If myValue = 222 Then Continue For
                        Try
                            intVal = swSourceExt.GetUserPreferenceInteger(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified)
                            swTargetExt.SetUserPreferenceInteger(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified, intVal)
                            pBar1.Value = Math.Min(100, 100 * i / UBound(varEnumValues))
                            Application.DoEvents()
                        Catch ex As Exception
                            Debug.Print(ex.ToString)
                        End Try
                    Next i
                End If
            End If

            If cDouble.Checked Then
                lblDoc.Text = "Setting Decimal Options"

                varEnumValues = ListEnumValues(GetType(swUserPreferenceDoubleValue_e))
                If Not varEnumValues Is Nothing Then
                    For i = 0 To UBound(varEnumValues)
                        myValue = varEnumValues(i)
                        ' These two values are excluded from the double copy in the same way as
                        ' the skipped integer value above.
                        If myValue = 94 Then Continue For
                        If myValue = 188 Then Continue For
                        Try
                            dValue = swSourceExt.GetUserPreferenceDouble(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified)
                            swTargetExt.SetUserPreferenceDouble(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified, dValue)
                            pBar1.Value = Math.Min(100, 100 * i / UBound(varEnumValues))
                            Application.DoEvents()
                        Catch ex As Exception
                            Debug.Print(ex.ToString)
                        End Try
                    Next i
                End If
            End If
            If cFont.Checked Then
                lblDoc.Text = "Setting Font Options"

                varEnumValues = ListEnumValues(GetType(swUserPreferenceTextFormat_e))
                If Not varEnumValues Is Nothing Then
                    For i = 0 To UBound(varEnumValues)
                        myValue = varEnumValues(i)
                        Try
                            swTextFormat = swSourceExt.GetUserPreferenceTextFormat(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified)
                            ' A text format is only written when the source returns one, so a
                            ' Nothing result leaves the target's font setting as it was.
                            If Not swTextFormat Is Nothing Then
                                swTargetExt.SetUserPreferenceTextFormat(myValue, swUserPreferenceOption_e.swDetailingNoOptionSpecified, swTextFormat)
                            End If
                            pBar1.Value = Math.Min(100, 100 * i / UBound(varEnumValues))
                            Application.DoEvents()
                        Catch ex As Exception
                            Debug.Print(ex.ToString)
                        End Try
                    Next i
                End If
            End If

            ' Copy Custom Properties

            If cProperties.Checked Then
                lblDoc.Text = "Setting Custom Properties"

                ' Property names come from the source; the same configuration name argument is
                ' used for the type lookup, the value lookup and the write in SetVariable.
                varEnumValues = Part1.GetCustomInfoNames2("")
                If varEnumValues Is Nothing Then
                ElseIf Not varEnumValues Is Nothing Then
                    For i = 0 To UBound(varEnumValues)
                        Try
                            ' Overwrites myType with the property's type, so SetVariable can
                            ' create a missing property with the source's type.
                            myType = Part1.GetCustomInfoType3("", varEnumValues(i))
                            stat = Part1.CustomInfo2("", varEnumValues(i))
                            Call SetVariable(varEnumValues(i), stat, myType)
                            pBar1.Value = Math.Min(100, 100 * i / UBound(varEnumValues))
                            Application.DoEvents()
                        Catch ex As Exception
                            Debug.Print(ex.ToString)
                        End Try
                    Next i
                Else
                    ' No custom properties were found
                End If
            End If

            ' Close and save the target document
            Part2.ForceRebuild3(False)
            ' Rebuilt, then saved silently; any error and warning codes land in swErrors and
            ' swWarnings.
            Part2.Save3(swSaveAsOptions_e.swSaveAsOptions_Silent, swErrors, swWarnings)

            ' Close the target document
            swApp.QuitDoc(Part2.GetTitle)
            ' Cleared after QuitDoc, so no later SetVariable call can reach a document that has
            ' been closed.
            Part2 = Nothing

        End If  ' If Part2 Is Nothing then
    End Sub

    ''' <summary>
    ''' Writes one custom property into Part2. An existing property keeps its type and only gets the
    ''' new value. A property reported as unknown type, meaning absent, is added with myType taken
    ''' from the source.
    ''' </summary>
    Private Sub SetVariable(ByVal myProp As String, ByVal myVal As Object, ByVal myType As Integer)

        Dim swCustPropType As Integer

        swCustPropType = Part2.GetCustomInfoType3("", myProp)

        If swCustPropType <> swCustomInfoType_e.swCustomInfoUnknown Then
            ' Property exists
            Part2.CustomInfo2("", myProp) = myVal
        Else
            ' Property doesn't exist
            Call Part2.AddCustomInfo3("", myProp, myType, myVal)
        End If

    End Sub

    ''' <summary>
    ''' Returns the boxed values of every constant in enum_type, in the order GetFields gives them,
    ''' or Nothing when there are none, which each caller tests before looping. An enum's instance
    ''' field value__ is not a literal, so IsLiteral filters it out.
    ''' </summary>
    Public Function ListEnumValues(ByVal enum_type As System.Type) As Object()

        ' Get the fields defined by this type.
        Dim enum_fields() As FieldInfo = _
            enum_type.GetFields()

        ' This will hold the values of the fields.
        Dim results() As Object = Nothing
        ' Starts at -1 so the first match grows the array to one element at index 0; ReDim
        ' Preserve then grows it by one per constant.
        Dim num_fields As Integer = -1
        For Each field_info As FieldInfo In enum_fields

            ' Exclude values that are not defined by the
            ' enumerated type.
            If field_info.IsLiteral Then
                ' Add the value to the list.
                num_fields += 1
                ReDim Preserve results(num_fields)
                results(num_fields) = field_info.GetValue(Nothing)
            End If
        Next field_info

        Return results

    End Function

    Private Sub btnSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSource.Click
        ' Only part, assembly and drawing files are offered as the source.
        OpenFileDialog1.Filter = "SolidWorks Documents (*.sldprt;*.sldasm;*.slddrw)|*.sldprt;*.sldasm;*.slddrw"
        Dim myResponse As DialogResult = OpenFileDialog1.ShowDialog()
        If myResponse <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        tSource.Text = OpenFileDialog1.FileName
    End Sub

    Private Sub btnTargetFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTargetFolder.Click
        Dim myResponse As DialogResult = FolderBrowserDialog1.ShowDialog()
        If myResponse <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        tTargetFolder.Text = FolderBrowserDialog1.SelectedPath
    End Sub

    Private Sub frmCopyDocProps_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only an OK result runs the copy; any other close ends without touching SolidWorks.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        Dim Errors As Integer, Warnings As Integer
        Dim swDocType As Integer
        ' The source is required in both modes; folder mode also needs the folder, and file mode
        ' needs the target file.
        If tSource.Text = "" _
            Or (RadioButton1.Checked AndAlso tTargetFolder.Text = "") _
            Or (RadioButton2.Checked AndAlso tTargetFile.Text = "") _
            Then
            MsgBox("Please select the Source Document and Target Folder/File.")

            ' Setting this flag to true prevents the form from closing
            e.Cancel = True
            Exit Sub
        End If

        ' Option Compare Text makes this match case-insensitive, so ".SLDPRT" counts as a part.
        ' Any other extension, including an unexpected one, is opened as a drawing.
        Select Case Path.GetExtension(tSource.Text)
            Case ".sldprt"
                swDocType = swDocumentTypes_e.swDocPART
            Case ".sldasm"
                swDocType = swDocumentTypes_e.swDocASSEMBLY
            Case Else
                swDocType = swDocumentTypes_e.swDocDRAWING
        End Select

        ' A single target must share the source's extension, compared case-insensitively under
        ' Option Compare Text, so OpenDoc6 gets a matching document type.
        If RadioButton2.Checked Then
            Dim tgtExt As String = Path.GetExtension(tTargetFile.Text)

            If tgtExt <> Path.GetExtension(tSource.Text) Then
                MsgBox("Source file and target files must be of same type.")
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' Obtains the SolidWorks application through COM on every OK close.
        swApp = CreateObject("SldWorks.Application")
        Part1 = swApp.OpenDoc6(tSource.Text, swDocType, swOpenDocOptions_e.swOpenDocOptions_Silent, "", Errors, Warnings)

        ' Cancelling the close keeps the form open so another source can be chosen.
        If Part1 Is Nothing Then
            MsgBox("Unable to open document " & tSource.Text)
            e.Cancel = True
            Exit Sub
        End If

        Dim current As Integer
        Dim targetDoc As String
        If RadioButton1.Checked Then
            current = 1
            ' Folder mode processes only files with the source's extension; e.g. a .sldasm source
            ' picks every *.sldasm file in the folder.
            Dim maxcount As Integer = Directory.GetFiles(tTargetFolder.Text, "*" & Path.GetExtension(tSource.Text)).Length
            For Each targetDoc In Directory.GetFiles(tTargetFolder.Text, "*" & Path.GetExtension(tSource.Text))
                lblDocs.Text = "Processing document " & current & " of " & maxcount
                ' Overall progress by file count, e.g. document 3 of 4 sets the bar to 75.
                pBar2.Value = 100 * current / maxcount
                ' InStr returns 0 when the full path has no tilde; a tilde anywhere, folder name
                ' included, skips the file while it is still counted.
                If InStr(targetDoc, "~") = 0 Then
                    ProcessDoc(targetDoc, swDocType)
                End If
                current += 1
            Next targetDoc
            ' This insane loop is to handle the situation of converting an assembly. Convert all the
            ' assemblies, then process the parts to handle any annotations on faces.
            If swDocType = swDocumentTypes_e.swDocASSEMBLY Then
                swDocType = swDocumentTypes_e.swDocPART
                Dim strExt As String = ".sldprt"
                For Each targetDoc In Directory.GetFiles(tTargetFolder.Text, "*" & strExt)
                    lblDocs.Text = "Processing document " & current & " of " & maxcount
                    ' current keeps counting from the first pass while maxcount still holds the
                    ' assembly count, so Math.Min holds the bar at 100; e.g. 4 assemblies and 6
                    ' parts reach 100*10/4 = 250, shown as 100.
                    pBar2.Value = Math.Min(100, 100 * current / maxcount)
                    If InStr(targetDoc, "~") = 0 Then
                        ProcessDoc(targetDoc, swDocType)
                    End If
                    current += 1
                Next targetDoc
            End If
        Else
            ' File mode processes exactly one target with the source's document type.
            targetDoc = tTargetFile.Text
            ProcessDoc(targetDoc, swDocType)
        End If

    End Sub

    Private Sub frmCopyDocProps_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub btnTargetFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTargetFile.Click
        OpenFileDialog1.Filter = "SolidWorks Documents (*.sldprt;*.sldasm;*.slddrw)|*.sldprt;*.sldasm;*.slddrw"
        Dim myResponse As DialogResult = OpenFileDialog1.ShowDialog()
        If myResponse <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        tTargetFile.Text = OpenFileDialog1.FileName
    End Sub

    ''' <summary>
    ''' Handles both radio buttons, so whichever one is checked enables its own browse button and
    ''' disables the other.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged, RadioButton2.CheckedChanged
        If RadioButton1.Checked Then
            btnTargetFolder.Enabled = True
            btnTargetFile.Enabled = False
        Else
            btnTargetFolder.Enabled = False
            btnTargetFile.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Button1's DialogResult is OK, so this close reaches frmCopyDocProps_FormClosing with an OK result
    ''' and starts the copy.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' To prevent this button from closing the program, comment this line out.
        Me.Close()
    End Sub

    ''' <summary>
    ''' The copy runs only if the form's DialogResult is OK when this close reaches
    ''' frmCopyDocProps_FormClosing.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

End Class
