' Keeps the program's property settings and does the custom-property work on the active SolidWorks
' document held in Part. GetPropertyDefinitions loads two XML files into the module-level
' myPropertyDefs and myPropertyOptions, falling back to built-in defaults. GetPartNumber reads
' those options and writes the document's properties, material, mass and type to Input.txt beside
' an external number program. It runs that program, reads Output.txt back, applies the returned
' properties and number, and then names the document or records the name. The remaining routines
' delete properties per configuration, write bounding-box sizes, and copy a drawing's model
' properties. Option Compare Text makes every string comparison and InStr search in the module
' ignore case.
Option Compare Text

Imports System.IO
Imports System.Collections
Imports System.Collections.Generic
Imports System.Xml
Imports System.Xml.Serialization
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.Runtime.InteropServices.Marshal


''' <summary>
''' Module
''' </summary>
Module mdlProperties

    ''' <summary>
    ''' Save folder: GetPartNumber takes it from the document, the saved setting, the generator's
    ''' Location line or the folder dialog, and gives it a trailing backslash before use.
    ''' </summary>
    Public myLocation As String

    ''' <summary>
    ''' Empty means GetPropertyDefinitions substitutes PropertyDefinitions.xml under myAppPath.
    ''' </summary>
    Public myPropertyDefinitionsFile As String = ""

    ''' <summary>
    ''' Empty means GetPropertyDefinitions substitutes PropertyOptions.xml under myAppPath.
    ''' </summary>
    Public myPropertyOptionsFile As String = ""

    Public myPropertyDefs As New DraleFen.clsPropertyDefinitions

    Public myPropertyOptions As New DraleFen.clsPropertyOptions

    ''' <summary>
    ''' Set only in isVirtual mode, to the bare number that also becomes the document title.
    ''' </summary>
    Public myVirtualNumber As String = ""

    ''' <summary>
    ''' Set only in isVirtualSave mode, to the full folder, number and extension path; nothing is
    ''' saved under it here.
    ''' </summary>
    Public myVirtualFileName As String = ""


    Public myIgnoreConfigs As Boolean = False


    ''' <summary>
    ''' Each half runs the same way: a missing file yields a default that is written to disk only
    ''' when myEnablePropertiesAddin is on, and an unreadable file yields the same default without
    ''' writing. GetPartNumber reads NumberExe and the other options from the myPropertyOptions this
    ''' sub replaces.
    ''' </summary>
    Public Sub GetPropertyDefinitions()
        If myPropertyDefinitionsFile = "" Then
            myPropertyDefinitionsFile = myAppPath & "PropertyDefinitions.xml"
        End If
        If Not System.IO.File.Exists(myPropertyDefinitionsFile) Then
            ' The default definition set holds a single mandatory "Description" property of
            ' unknown type.
            myPropertyDefs = New clsPropertyDefinitions
            Dim iProp As New clsProperty
            iProp.Name = "Description"
            iProp.PropertyType = swCustomInfoType_e.swCustomInfoUnknown
            iProp.Mandatory = True
            myPropertyDefs.Properties.Add(iProp)
            ' When the add-in is off, the default lives only in memory, so the next call rebuilds
            ' it because the file is still missing.
            If myEnablePropertiesAddin Then
                Dim writer As New System.IO.StreamWriter(myPropertyDefinitionsFile)
                Dim x As New System.Xml.Serialization.XmlSerializer(GetType(clsPropertyDefinitions))
                Try
                    x.Serialize(writer, myPropertyDefs)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
                writer.Close()
            End If
        Else
            Try
                Dim tmpDefs As New clsPropertyDefinitions
                Dim s As System.Xml.Serialization.XmlSerializer
                s = New System.Xml.Serialization.XmlSerializer(GetType(clsPropertyDefinitions))
                Using reader As New System.IO.StreamReader(myPropertyDefinitionsFile)
                    ' Deserialize returns Object; the assignment casts it implicitly to
                    ' clsPropertyDefinitions.
                    tmpDefs = s.Deserialize(reader)
                End Using
                myPropertyDefs = tmpDefs
            Catch ex As Exception
                ' Any read or parse error ends here, and the definitions fall back to the same
                ' single "Description" default used for a missing file.
                MsgBox("Error reading the Property Definitions File " & _
                myPropertyDefinitionsFile)
                myPropertyDefs = New clsPropertyDefinitions
                Dim tmpProp As New clsProperty
                tmpProp.Name = "Description"
                tmpProp.PropertyType = swCustomInfoType_e.swCustomInfoUnknown
                tmpProp.Mandatory = True
                myPropertyDefs.Properties.Add(tmpProp)
            End Try
        End If

        If myPropertyOptionsFile = "" Then
            myPropertyOptionsFile = myAppPath & "PropertyOptions.xml"
        End If
        If Not System.IO.File.Exists(myPropertyOptionsFile) Then
            myPropertyOptions = New clsPropertyOptions
            ' EnableProperties in a fresh default follows the add-in flag at the time of the call.
            myPropertyOptions.EnableProperties = myEnablePropertiesAddin
            If myEnablePropertiesAddin Then
                Dim writer As New System.IO.StreamWriter(myPropertyOptionsFile)
                Dim x As New System.Xml.Serialization.XmlSerializer(GetType(clsPropertyOptions))
                Try
                    x.Serialize(writer, myPropertyOptions)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try
                writer.Close()
            End If
        Else
            Try
                Dim tmpOptions As New clsPropertyOptions
                Dim s As System.Xml.Serialization.XmlSerializer
                s = New System.Xml.Serialization.XmlSerializer(GetType(clsPropertyOptions))
                Using reader As New System.IO.StreamReader(myPropertyOptionsFile)
                    tmpOptions = s.Deserialize(reader)
                End Using
                myPropertyOptions = tmpOptions
            Catch ex As Exception
                MsgBox("Error reading the Property Options File " & _
        myPropertyOptionsFile)
                myPropertyOptions = New clsPropertyOptions
                myPropertyOptions.EnableProperties = myEnablePropertiesAddin
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Returns Cancel on any error, missing number, dialog cancel or refused overwrite; Ignore when
    ''' the generator answers "CANCEL"; OK otherwise. Modes: normal (folder dialog and save name),
    ''' isVirtualSave (path only, stored in myVirtualFileName) and isVirtual (title only).
    ''' removeCustomProps turns on the property deletion driven by the options.
    ''' </summary>
    Public Function GetPartNumber(ByVal isVirtual As Boolean, ByVal isVirtualSave As Boolean, ByVal removeCustomProps As Boolean) As DialogResult
        Dim myErr As String = ""
        Dim myLine As String
        Dim myPos As Integer
        Dim myParts() As String
        Dim myOutput As String
        Dim myInput As String
        Dim myNumber As String = ""
        Dim iSaveFolder As FolderBrowserDialog
        Dim myResult As DialogResult
        Dim myOrigPath As String
        Dim myFilename As String
        Dim myExt As String = ""
        Dim oldName As String = ""
        Dim myMgr As CustomPropertyManager
        Dim varNames As Object = Nothing
        Dim varValues As Object = Nothing
        Dim resolved As Object = Nothing
        Dim myNumProps As Integer
        Dim myProp As Integer
        Dim myPartDoc As PartDoc
        Dim swmtlname As String
        Dim swmtllib As String = ""
        Dim swMassPropExt As MassProperty
        Dim prevPropNames As New Generic.List(Of String)
        Dim prevPropValues As New Generic.List(Of String)

        'Find whether the solidworks materials exist
        Dim swmtlFolder As String = swApp.GetUserPreferenceStringValue(swUserPreferenceStringValue_e.swFileLocationsMaterialPropertyDatabases)

        ' In case of multiple paths in the Path string
        Dim s As String() = Split(swmtlFolder, ";")
        ' Only the first folder of a list is kept, e.g. "C:\A;C:\B" gives "C:\A"; the material
        ' database path used later is built from it.
        If Not s Is Nothing Then
            swmtlFolder = s(0)
        End If

        ' The generator's own folder is the exchange folder for Input.txt and Output.txt.
        If Not System.IO.File.Exists(myPropertyOptions.NumberExe) Then
            MsgBox("Cannot find part number generator program: " & myPropertyOptions.NumberExe)
            Return DialogResult.Cancel
        End If
        ' Delete the Output file if it exists
        Dim numberPath As String = System.IO.Path.GetDirectoryName(myPropertyOptions.NumberExe) & "\"
        myOutput = numberPath & "Output.txt"
        ' Stale files are removed first so results from an earlier run cannot be read as this
        ' run's output.
        If System.IO.File.Exists(myOutput) Then
            Try
                System.IO.File.Delete(myOutput)
            Catch ex As Exception
                MsgBox("Couldn't remove previous number information from " & _
                       myOutput & vbCrLf & ex.ToString)
                Return DialogResult.Cancel
            End Try
        End If
        ' Delete the Input file if it exists
        myInput = numberPath & "Input.txt"
        If System.IO.File.Exists(myInput) Then
            Try
                System.IO.File.Delete(myInput)
            Catch ex As Exception
                MsgBox("Couldn't remove previous number information from " & _
                       myInput & vbCrLf & ex.ToString)
                Return DialogResult.Cancel
            End Try
        End If

        'Create the input file

        myMgr = Part.Extension.CustomPropertyManager("")
        ' Get the property values
        Dim writer As System.IO.StreamWriter = Nothing
        Try
            writer = New System.IO.StreamWriter(myInput)

            Try
                ' GetAll fills the name, value and resolved-value arrays and returns the count.
                ' Errors here are swallowed so the material, weight and type lines are still
                ' written.
                myNumProps = myMgr.GetAll(varNames, varValues, resolved)
                If myNumProps > 0 Then
                    For myProp = 1 To myNumProps
                        ' One "name,resolved value" line per property, e.g. Description=Bracket
                        ' gives "Description,Bracket".
                        writer.WriteLine(varNames(myProp - 1) & "," & resolved(myProp - 1))
                    Next
                End If
            Catch exc As Exception
            End Try

            If Part.GetType = swDocumentTypes_e.swDocPART Then
                myPartDoc = Part
                ' swmtllib is filled ByRef with the material's library name.
                swmtlname = myPartDoc.GetMaterialPropertyName2("", swmtllib)
                writer.WriteLine("SWMaterial," & swmtlname)
                writer.WriteLine("MaterialLib," & swmtllib)
            End If
            If Part.GetType = swDocumentTypes_e.swDocPART Or Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                swMassPropExt = Part.Extension.CreateMassProperty
                ' With system units off, Mass is in the document's units and is rounded to two
                ' places, e.g. 1.23456 becomes 1.23.
                swMassPropExt.UseSystemUnits = False
                writer.WriteLine("SWWeight," & Math.Round(swMassPropExt.Mass, 2))
            End If
            ' The document type is written as the enum's integer value.
            writer.WriteLine("PartType," & Part.GetType)
            writer.Close()

        Catch ex As Exception
            If writer IsNot Nothing Then writer.Close()
            MsgBox("Error in generating part number: " & ex.Message)
            Return DialogResult.Cancel
        End Try

        Try
            ' Wait=True blocks until the generator exits, so Output.txt is complete before it is
            ' read. The quotes allow spaces in the path.
            Call Shell("""" & myPropertyOptions.NumberExe & """", AppWinStyle.MaximizedFocus, True)

        Catch ex As Exception
            MsgBox("Error in generating part number: " & ex.Message)
            Return DialogResult.Cancel
        End Try


        ' A saved document defaults to its own folder unless this is a virtual save; otherwise the
        ' last saved path is used, falling back to the SolidWorks working directory.
        If Part.GetPathName <> "" And Not isVirtualSave Then
            myLocation = System.IO.Path.GetDirectoryName(Part.GetPathName)
        Else
            myOrigPath = swApp.GetCurrentWorkingDirectory
            myLocation = GetSetting("DraleFen", "PropertySettings", "Path", myOrigPath)
        End If

        ' Now read in the output file so we can assign properties
        Try
            If System.IO.File.Exists(myOutput) Then

                Dim reader As New System.IO.StreamReader(myOutput)
                Do While Not reader.EndOfStream
                    myLine = reader.ReadLine
                    myParts = Split(myLine, ",")
                    ' Only lines that split into exactly two fields count. "Number,12345" sets the
                    ' number, "Location,D:\Parts" sets the folder, and "Rev,A" is queued as a
                    ' property. "Note,a,b" and lines without a comma are ignored. Keys match
                    ' case-insensitively.
                    If UBound(myParts) = 1 Then 'If we have exactly two parts
                        If myParts(0) = "Number" Then
                            myNumber = myParts(1)
                        ElseIf myParts(0) = "Location" Then
                            myLocation = myParts(1)
                        Else
                            prevPropNames.Add(myParts(0))
                            prevPropValues.Add(myParts(1))
                        End If
                    End If
                Loop
                reader.Close()
            End If

        Catch ex As Exception
            MsgBox("Error in generating part number: " & ex.Message)
            Return DialogResult.Cancel
        End Try

        ' A missing Output.txt or a missing Number line ends the call before any property is
        ' touched.
        If myNumber = "" Then Return DialogResult.Cancel

        ' Because of Option Compare Text, "cancel" in any case also counts.
        If myNumber = "CANCEL" Then
            Return DialogResult.Ignore
        End If

        Dim strConfigProp As String
        Dim strProperty As String
        ' Delete all config properties of the CustomPropertyManagers
        If removeCustomProps Then
            ' With this option, every configuration-specific property is cleared, and the listed
            ' names are removed from the document-level tab only. Without it, DeleteProperty
            ' removes each listed name from the document tab and from every configuration.
            If myPropertyOptions.RemoveAllConfigProperties Then
                DeleteAllConfigProperties(Part)
                For Each strConfigProp In myPropertyOptions.RemoveProperties
                    DeleteConfigProperty(Part, strConfigProp, "")
                Next
            Else
                For Each strProperty In myPropertyOptions.RemoveProperties
                    DeleteProperty(Part, strProperty)
                Next
            End If

        End If
        ' Set the properties

        For myProp = 0 To prevPropNames.Count - 1
            ' Returned pairs go to the document-level custom properties in file order, before the
            ' save folder is chosen.
            SetVariable(myMgr, prevPropNames(myProp), prevPropValues(myProp))
            ' A non-empty SWMaterial on a part also applies that material from "solidworks
            ' materials.sldmat" in the first material database folder.
            If prevPropNames(myProp) = "SWMaterial" And _
            Part.GetType = swDocumentTypes_e.swDocPART And _
                prevPropValues(myProp) <> "" Then
                myPartDoc = Part
                ' To set a material, need to pass database name and
                ' material name
                myPartDoc.SetMaterialPropertyName2("", swmtlFolder & "\solidworks materials.sldmat", prevPropValues(myProp))
            End If
        Next

        ' The folder dialog appears only in normal mode and only when HideSaveDialog is off.
        If Not myPropertyOptions.HideSaveDialog Then
            If Not isVirtual Then
                If Not isVirtualSave Then
                    ' Get the save folder
                    iSaveFolder = New System.Windows.Forms.FolderBrowserDialog
                    iSaveFolder.SelectedPath = myLocation
                    ' Repeats until the user cancels or picks a folder that satisfies
                    ' FolderMustInclude.
                    While (True)
                        myResult = iSaveFolder.ShowDialog
                        If myResult <> DialogResult.OK Then
                            Try
                                ' On cancel, the generator runs again with the number as its
                                ' argument, any launch error is ignored, and Cancel is returned
                                ' without writing Number.
                                Call Shell("""" & myPropertyOptions.NumberExe & """ " & myNumber, AppWinStyle.MaximizedFocus, True)
                            Catch ex As Exception
                            End Try
                            Return DialogResult.Cancel
                        End If
                        myLocation = iSaveFolder.SelectedPath
                        ' The file name is appended directly to myLocation, so the folder must end
                        ' in a backslash.
                        If Right(myLocation, 1) <> "\" Then
                            myLocation = myLocation & "\"
                        End If

                        If myPropertyOptions.FolderMustInclude = "" Then
                            Exit While
                        Else
                            ' InStr returns a position above zero on a match, which counts as
                            ' True. E.g. "Vault" matches "C:\vault\Parts\" without regard to case.
                            If InStr(myLocation, myPropertyOptions.FolderMustInclude) Then
                                Exit While
                            End If
                        End If
                        MsgBox("The location must be inside the Vault folder """ & myPropertyOptions.FolderMustInclude & """")
                    End While

                End If
            End If
        End If

        ' Number is written only after a folder is accepted. A cancel in the dialog still leaves
        ' the other output properties already set above.
        SetVariable(myMgr, "Number", myNumber)

        ' The number alone is the file name; folder and extension are added per mode below.
        myFilename = myNumber

        ' Name the part; the folder from the document or the generator gets its "\" here too.
        If Right(myLocation, 1) <> "\" Then myLocation = myLocation & "\"
        ' E.g. location "D:\Parts\", number "12345", part document gives "D:\Parts\12345.SLDPRT".
        If Not isVirtual Then
            If Not isVirtualSave Then
                ' A document type other than part, assembly or drawing leaves the extension empty.
                If Part.GetType = swDocumentTypes_e.swDocPART Then myExt = ".SLDPRT"
                If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then myExt = ".SLDASM"
                If Part.GetType = swDocumentTypes_e.swDocDRAWING Then myExt = ".SLDDRW"

                myFilename = myLocation & myFilename & myExt

                ' The folder is remembered in the working directory and in the "Path" setting read
                ' back as the default on the next call.
                swApp.SetCurrentWorkingDirectory(myLocation)
                SaveSetting("DraleFen", "PropertySettings", "Path", myLocation)

                ' When PromptForFilename is on, neither the overwrite check nor the save-as name
                ' is applied.
                If Not myPropertyOptions.PromptForFilename Then
                    If System.IO.File.Exists(myFilename) Then
                        ' The default button is No, so a quick Enter does not overwrite.
                        myResult = MessageBox.Show("Warning! File " & myFilename & " already exists. Do you want to overwrite it?", "Overwrite File?", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                        If myResult = DialogResult.No Then Return DialogResult.Cancel
                    End If
                    ' Only the save-as name is set here; this function writes no model file.
                    Part.SetSaveAsFileName(myFilename)
                End If
            Else
                If Part.GetType = swDocumentTypes_e.swDocPART Then myExt = ".SLDPRT"
                If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then myExt = ".SLDASM"
                If Part.GetType = swDocumentTypes_e.swDocDRAWING Then myExt = ".SLDDRW"

                myFilename = myLocation & myFilename & myExt

                swApp.SetCurrentWorkingDirectory(myLocation)
                SaveSetting("DraleFen", "PropertySettings", "Path", myLocation)
                ' Virtual save computes the same path, with no overwrite check, and leaves it for
                ' the caller.
                myVirtualFileName = myFilename

            End If

        Else
            ' Virtual mode uses the bare number as the title, with no folder or extension.
            Part.SetTitle2(myFilename)
            myVirtualNumber = myFilename
        End If
        Return DialogResult.OK

    End Function

    ''' <summary>
    ''' Drawings are skipped. For other documents, each configuration's own property manager is
    ''' asked for its names, which are then deleted.
    ''' </summary>
    Sub DeleteAllConfigProperties(ByVal myDoc As ModelDoc2)

        Dim myMgr As CustomPropertyManager
        Dim vNames As Object
        Dim configNames As Object
        Dim myConfig As String
        Dim configList As New Generic.List(Of String)
        Dim prevPropNames As New Generic.List(Of String)


        If myDoc.GetType <> swDocumentTypes_e.swDocDRAWING Then
            configNames = myDoc.GetConfigurationNames
            If Not configNames Is Nothing Then
                ' GetConfigurationNames returns an array of names, copied into a typed list for
                ' the loop.
                configList.AddRange(configNames)
                For Each myConfig In configList
                    myMgr = myDoc.Extension.CustomPropertyManager(myConfig)
                    vNames = myMgr.GetNames
                    If Not vNames Is Nothing Then
                        prevPropNames.AddRange(vNames)
                        For Each myVar As String In prevPropNames
                            myMgr.Delete(myVar)
                        Next
                    End If
                Next

            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes Length, Width and Height in millimetres from the bounding box of Part.Body, sorted
    ''' largest to smallest. Decimal places come from myLength if passed, else from the existing
    ''' Length property, else 2; myLength is ByRef, so the caller gets the count used.
    ''' </summary>
    Public Sub CalcMassProps(ByVal myMgr As CustomPropertyManager, _
        Optional ByRef myLength As Integer = -1)
        Dim temp As Double
        Dim l As Double
        Dim w As Double
        Dim h As Double
        Dim c As Double
        Dim resolved As Object
        Dim s As String

        Dim numLength As String = GetVariable(myMgr, "Length")

        If Not numLength = "" And myLength = -1 Then
            ' Get length of number part if not already passed in
            ' as fixed value
            Dim p As Integer = InStr(numLength, ".")
            ' E.g. "125.50": p=4, length 6, so 2 decimals. "125." has p equal to the length and
            ' leaves the count unset.
            If p > 0 And p < Len(numLength) Then
                myLength = Len(numLength) - p
            End If
        End If
        ' If still not set default to 2
        If Not myLength > -1 Then myLength = 2

        Dim iBodyBox As Double()

        Dim bodies As Object
        Dim body2 As Body2
        Dim formatting As String
        If myLength = 0 Then
            formatting = "###0"
        Else
            ' E.g. myLength 3 gives "###0.000", so 42.5 is written as "42.500".
            formatting = "###0." & New String("0"c, myLength)
        End If

        body2 = Part.Body
        ' With no body, nothing is written.
        If body2 Is Nothing Then Exit Sub

        ' GetBodyBox returns xmin, ymin, zmin, xmax, ymax, zmax in metres; each span times 1000
        ' gives millimetres.
        resolved = Part.Body.GetBodyBox

        l = Math.Abs(resolved(3) - resolved(0)) * 1000
        w = Math.Abs(resolved(4) - resolved(1)) * 1000
        h = Math.Abs(resolved(5) - resolved(2)) * 1000
        ' Three compare-and-swap steps sort l ≥ w ≥ h. E.g. 10,20,30 becomes 10,30,20, then
        ' 30,10,20, then 30,20,10.
        If h > w Then
            temp = w
            w = h
            h = temp
        End If
        If w > l Then
            temp = l
            l = w
            w = temp
        End If
        If h > w Then
            temp = w
            w = h
            h = temp
        End If
        SetVariable(myMgr, "Length", Format(l, formatting))
        SetVariable(myMgr, "Width", Format(w, formatting))
        SetVariable(myMgr, "Height", Format(h, formatting))

    End Sub

    ''' <summary>
    ''' The name is removed from the document-level tab first, then from every configuration;
    ''' drawings get only the document-level step.
    ''' </summary>
    Sub DeleteProperty(ByVal myDoc As ModelDoc2, ByVal myProp As String)
        Dim configList As New Generic.List(Of String)
        DeleteConfigProperty(myDoc, myProp, "")
        Dim configNames As Object
        If myDoc.GetType <> swDocumentTypes_e.swDocDRAWING Then
            configNames = myDoc.GetConfigurationNames
            If Not configNames Is Nothing Then
                configList.AddRange(configNames)
                For Each myConfig As String In configList
                    DeleteConfigProperty(myDoc, myProp, myConfig)
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' An empty myConfig addresses the document-level custom tab. Names match case-insensitively,
    ''' so "description" removes "Description".
    ''' </summary>
    Sub DeleteConfigProperty(ByVal myDoc As ModelDoc2, ByVal myProp As String, ByVal myConfig As String)

        Dim myMgr As CustomPropertyManager
        Dim vNames As Object
        Dim prevPropNames As New Generic.List(Of String)

        myMgr = myDoc.Extension.CustomPropertyManager(myConfig)
        vNames = myMgr.GetNames
        If Not vNames Is Nothing Then
            ' Names are copied into a list before any delete.
            prevPropNames.AddRange(vNames)
            For Each myVar As String In prevPropNames
                If myVar = myProp Then
                    myMgr.Delete(myVar)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the first drawing view's model properties onto the drawing's document-level tab. The
    ''' first GetFirstView result is the sheet, so the next view is the first real view; if it is
    ''' missing or unlinked, nothing happens.
    ''' </summary>
    Public Sub CopyProperties()
        Dim myMgr As CustomPropertyManager

        myMgr = Part.Extension.CustomPropertyManager("")
        Dim myView As View = Part.GetFirstView
        If myView Is Nothing Then Return
        myView = myView.GetNextView
        If myView Is Nothing Then Return

        Dim myModelName As String = myView.GetReferencedModelName

        If myModelName = "" Then Return

        Dim docType As swDocumentTypes_e = swDocumentTypes_e.swDocPART
        ' Only a name containing "SLDASM" opens as an assembly; every other name opens as a part.
        If InStr(UCase(myModelName), "SLDASM") <> 0 Then docType = swDocumentTypes_e.swDocASSEMBLY

        Dim partError As Integer
        Dim partWarning As Integer
        Dim myModelDoc As ModelDoc2
        Dim myConfig As String
        Dim myConfigMgr As CustomPropertyManager
        Dim variableNames As Object
        Dim numVariables As Integer
        Dim thisVar As Integer
        Dim prevVarName As String
        Dim prevVarValue As String

        myView.LoadModel()
        ' Hiding this document type keeps the view-only model from showing a window; visibility is
        ' restored right after the open.
        swApp.DocumentVisible(False, docType)

        myModelDoc = swApp.OpenDoc6(myModelName, docType, swOpenDocOptions_e.swOpenDocOptions_ViewOnly, "", partError, partWarning)

        swApp.DocumentVisible(True, docType)
        If myModelDoc Is Nothing Then Return

        Dim myCurrentDoc As ModelDoc2 = Part

        myConfig = myView.ReferencedConfiguration
        ' Configuration-specific properties are read only when ManageConfigs or
        ' ManageDrawingConfigs is set; otherwise the model's document-level tab is used.
        If Not myPropertyOptions.ManageConfigs And Not myPropertyOptions.ManageDrawingConfigs Then myConfig = ""
        myConfigMgr = myModelDoc.Extension.CustomPropertyManager(myConfig)
        variableNames = myConfigMgr.GetNames

        If Not variableNames Is Nothing Then
            ' UBound is the last index, so three names give 0 to 2.
            numVariables = UBound(variableNames)
            For thisVar = 0 To numVariables
                prevVarName = variableNames(thisVar)
                ' Each value is read through GetVariable and written under the same name on the
                ' drawing.
                prevVarValue = GetVariable(myConfigMgr, prevVarName)
                SetVariable(myMgr, prevVarName, prevVarValue)
            Next thisVar
        End If


    End Sub

End Module
