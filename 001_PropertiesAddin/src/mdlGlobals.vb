' Holds the add-in's shared settings and helpers. ReadOptionsFile loads Options.txt into the
' globals below. The Get/Set/Delete helpers read and write custom properties on the document in
' Part, using the configuration in myConfig. CopyProperties moves properties from a drawing's
' referenced model to the drawing, and CalcMassProps writes bounding-box sizes. GetPartNumber
' exchanges Input.txt and Output.txt with an external numbering program and then sets up the save
' path. Part, myConfig and the Options values must be set before these helpers run. Option Compare
' Text makes every = comparison on strings ignore case, including option keys and property names.
Option Compare Text
Imports System.Windows.Forms
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.IO

Module mdlGlobals

    Public myIgnoreConfigs As Boolean
    Public isNewConfig As Boolean
    Public isNew As Boolean
    ''' <summary>
    ''' Configuration whose properties are used for parts and assemblies. An empty string selects
    ''' the document-level property set, and the value "Default" makes SetVariable also write to the
    ''' document level.
    ''' </summary>
    Public myConfig As String
    ''' <summary>
    ''' Document that GetVariable, GetVariableValue, SetVariable, VariableExists, CalcMassProps and
    ''' GetPartNumber act on. CopyProperties swaps it for a moment and then restores it.
    ''' </summary>
    Public Part As ModelDoc2
    Public myPart As PartDoc
    Public swApp As SldWorks
    Public selMgr As SelectionMgr

    Public myMaterialLib As String
    ''' <summary>
    ''' Marker that stands for a line break inside property text. SetVariable turns it into vbCrLf,
    ''' and both getters turn vbCrLf back into it. ReadOptionsFile sets it to "$$" unless WRAPSTRING
    ''' overrides that.
    ''' </summary>
    Public wrapString As String
    Public myManageConfigs As Boolean
    Public myManageDrawingConfigs As Boolean
    Public myLocation As String
    Public myAppPath As String
    Public myTextPath As String
    Public myPartPrefix As String
    Public myAssyPrefix As String
    Public myDrawingPrefix As String
    Public myFileNameIncDesc As Boolean
    Public myPromptForFilename As Boolean
    Public myFolderMustInclude As String
    Public myFolderMustAvoid As String
    Public myVirtualNumber As String
    Public myVirtualFileName As String
    ''' <summary>
    ''' isVirtual and isVirtualSave choose which of the three save branches at the end of
    ''' GetPartNumber runs, and whether its folder dialog is shown.
    ''' </summary>
    Public isVirtual As Boolean
    Public isVirtualSave As Boolean
    ''' <summary>
    ''' Major version number, written by GetSwappVer.
    ''' </summary>
    Public swAppVer As Integer
    ''' <summary>
    ''' Text case from TEXTCASE: -1 means no recognised value, 0 is Upper, 1 is Lower and 2 is
    ''' TitleCase.
    ''' </summary>
    Public myCase As Integer
    Public myNumberExe As String
    Public myDropDownLength As Integer
    Public myHideForm As Boolean
    Public myHideSaveDialog As Boolean
    Public myHideDrawingDialog As Boolean
    Public myAvoidCopyProperties As Boolean
    Public myAllowCancel As Boolean
    ''' <summary>
    ''' Filled by each RemoveProperty line. It is cleared at the start of every ReadOptionsFile
    ''' pass, so a redirected file replaces the list rather than adding to it.
    ''' </summary>
    Public myRemoveProperties As New List(Of String)
    Public myRemoveAllConfigProperties As Boolean
    Public myAvoidVirtualParts As Boolean
    Public myIgnoreProperties As Boolean
    ''' <summary>
    ''' Built at the end of ReadOptionsFile from the four SQL fields below. Those fields keep their
    ''' initial values unless SQLUserName, SQLPwd, SQLServer or SQLDatabase lines change them, and
    ''' ReadOptionsFile never resets them.
    ''' </summary>
    Public mySQLConnectionString As String
    Public mySQLUserName As String = "sa"
    Public mySQLPwd As String = "YOUR_PASSWORD"
    Public mySQLServer As String = "sqlserver.example"
    Public mySQLDatabase As String = "SampleDatabase"
    ''' <summary>
    ''' Unlike myRemoveProperties, ReadOptionsFile never clears these lists. Entries from the
    ''' application-folder file and from a redirected file therefore both stay here, and repeated
    ''' reads add more.
    ''' </summary>
    Public myEPDMVariables As New List(Of String)
    Public myEPDMProperties As New List(Of String)

    Public Function UserName() As String
        UserName = Environment.UserName
    End Function

    ''' <summary>
    ''' Reads Options.txt from the add-in's own folder when fromRedirect is False. If that file
    ''' names a TEXTFILESFOLDER, it calls itself with True to read the Options.txt in that folder.
    ''' The second pass resets the globals again and re-applies only what the redirected file
    ''' contains, so the redirected file overrides the first one. Any exception shows a message box
    ''' and leaves the values assigned up to that point.
    ''' </summary>
    Public Sub ReadOptionsFile(ByVal fromRedirect As Boolean)
        Dim myS As StreamReader
        Dim words() As String
        Dim myNum As Integer
        Dim myCaseText As String = ""
        Dim myLine As String

        Try
            ' A missing file in the redirected folder ends the read without a message, before the reset.
            If fromRedirect AndAlso Not File.Exists(myTextPath & "\Options.txt") Then Exit Sub
            ' Reset global variables
            myMaterialLib = ""
            wrapString = ""
            myManageConfigs = False
            myIgnoreProperties = False
            ' The redirected pass keeps myTextPath, because it names the folder being read and the
            ' code after the loop needs it.
            If Not fromRedirect Then myTextPath = ""
            myPartPrefix = ""
            myAssyPrefix = ""
            myDrawingPrefix = ""
            myFileNameIncDesc = False
            myPromptForFilename = False
            myFolderMustInclude = ""
            myFolderMustAvoid = ""
            myCase = 0
            myNumberExe = ""
            myDropDownLength = 0
            myHideForm = False
            myHideSaveDialog = False
            myHideDrawingDialog = False
            myAvoidCopyProperties = False
            myAllowCancel = False
            myRemoveProperties.Clear()
            myAvoidVirtualParts = False
            myRemoveAllConfigProperties = False

            ' Folder of the running add-in assembly. It is used for the first Options.txt, for
            ' ".\" in NUMBERPROGRAM and as the fallback text folder.
            myAppPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

            If Not fromRedirect Then
                ' The True argument lets the reader detect the file's encoding from a byte-order
                ' mark.
                myS = New StreamReader(myAppPath & "\Options.txt", True)
            Else
                myS = New StreamReader(myTextPath & "\Options.txt", True)
            End If

            ' These defaults are applied only after the file has opened. If opening throws, the
            ' catch runs and the cleared values from above stay in place.
            myMaterialLib = "solidworks materials.sldmat"
            wrapString = "$$"
            myManageConfigs = True
            myManageDrawingConfigs = False
            myDropDownLength = 0
            myFolderMustInclude = ""
            myCase = -1
            PdmWorksHelpers.updateBorder = False

            ' Skips blank lines and lines starting with an apostrophe. Text after an apostrophe is
            ' dropped, and the rest is split on commas into a key and a value. For example,
            ' "HideForm,1 'hide it" gives words(0)="HideForm" and words(1)="1", which sets
            ' myHideForm to True. Only words(1) is used, so a value cannot contain a comma.
            Do Until myS.Peek = -1
                myLine = Trim(myS.ReadLine())
                If myLine = "" Or Left(myLine, 1) = "'" Then
                Else
                    words = Split(myLine, "'")
                    myLine = words(0)
                    words = Split(myLine, ",")

                    If UBound(words) >= 1 Then
                        ' Val returns 0 for text that is not numeric, so every on/off key is True
                        ' only when its value reads as exactly 1.
                        myNum = Val(words(1))

                        If words(0) = "Vault" Then PdmWorksHelpers.pdmPath = words(1)
                        If words(0) = "UPDATEBORDER" Then PdmWorksHelpers.updateBorder = IIf(myNum = 1, True, False)
                        If words(0) = "numRevs" Then PdmWorksHelpers.numRevs = myNum
                        If words(0) = "MANAGECONFIGS" Then myManageConfigs = IIf(myNum = 1, True, False)
                        If words(0) = "COPYCONFIGPROPSTODRAWING" Then myManageDrawingConfigs = IIf(myNum = 1, True, False)
                        If words(0) = "MATERIALLIB" Then myMaterialLib = words(1)
                        If words(0) = "WRAPSTRING" Then wrapString = words(1)
                        ' TEXTFILESFOLDER is honoured only in the first file, which keeps the
                        ' redirect to one level.
                        If Not fromRedirect And words(0) = "TEXTFILESFOLDER" Then myTextPath = words(1)
                        If words(0) = "PARTNUMBERPREFIX" Then myPartPrefix = words(1)
                        If words(0) = "ASSYNUMBERPREFIX" Then myAssyPrefix = words(1)
                        If words(0) = "DRAWINGNUMBERPREFIX" Then myDrawingPrefix = words(1)
                        If words(0) = "FolderMustInclude" Then myFolderMustInclude = words(1)
                        If words(0) = "FolderMustAvoid" Then myFolderMustAvoid = words(1)
                        If words(0) = "FileNameIncludesDescription" Then myFileNameIncDesc = IIf(myNum = 1, True, False)
                        If words(0) = "PromptForFilename" Then myPromptForFilename = IIf(myNum = 1, True, False)

                        If words(0) = "HideForm" Then myHideForm = IIf(myNum = 1, True, False)
                        If words(0) = "HideSaveDialog" Then myHideSaveDialog = IIf(myNum = 1, True, False)
                        If words(0) = "HideDrawingDialog" Then myHideDrawingDialog = IIf(myNum = 1, True, False)
                        If words(0) = "AvoidCopyProperties" Then myAvoidCopyProperties = IIf(myNum = 1, True, False)
                        If words(0) = "AllowCancel" Then myAllowCancel = IIf(myNum = 1, True, False)
                        If words(0) = "TEXTCASE" Then myCaseText = words(1)
                        If words(0) = "NUMBERPROGRAM" Then myNumberExe = words(1)
                        ' CInt, unlike Val, throws on text that is not numeric. The catch then
                        ' reports the error, and later lines are not read.
                        If words(0) = "DROPDOWNLENGTH" Then myDropDownLength = CInt(words(1))
                        If words(0) = "RemoveProperty" Then myRemoveProperties.Add(words(1))
                        If words(0) = "RemoveALLConfigProperties" Then myRemoveAllConfigProperties = IIf(myNum = 1, True, False)
                        If words(0) = "AvoidVirtualParts" Then myAvoidVirtualParts = IIf(myNum = 1, True, False)
                        If words(0) = "IgnoreProperties" Then myIgnoreProperties = IIf(myNum = 1, True, False)
                        If words(0) = "SQLUserName" Then mySQLUserName = words(1)
                        If words(0) = "SQLPwd" Then mySQLPwd = words(1)
                        If words(0) = "SQLDatabase" Then mySQLDatabase = words(1)
                        If words(0) = "SQLServer" Then mySQLServer = words(1)
                        If words(0) = "EPDMVariable" Then myEPDMVariables.Add(words(1))
                        If words(0) = "EPDMProperty" Then myEPDMProperties.Add(words(1))

                    End If
                End If
            Loop

            myS.Close()

            ' Adds a trailing backslash to the vault path. A path that is still unset becomes a
            ' single backslash.
            If Right(PdmWorksHelpers.pdmPath, 1) <> "\" Then PdmWorksHelpers.pdmPath &= "\"

            ' Any other TEXTCASE text, or none at all, leaves myCase at -1.
            If myCaseText = "Upper" Then myCase = 0
            If myCaseText = "Lower" Then myCase = 1
            If myCaseText = "TitleCase" Then myCase = 2

            ' Makes a relative program path absolute. For example, ".\Num.exe" becomes myAppPath &
            ' "\Num.exe".
            myNumberExe = Replace(myNumberExe, ".\", myAppPath & "\")

            ' A non-empty text folder gets a trailing backslash and triggers the redirected read.
            ' If that folder has no Options.txt, the redirected call exits before resetting
            ' anything, and the first file's values stay.
            If myTextPath <> "" Then
                If Right(myTextPath, 1) <> "\" Then myTextPath &= "\"
                If Not fromRedirect Then
                    Call ReadOptionsFile(True)
                End If
            Else
                ' With no TEXTFILESFOLDER, text files such as Properties.txt are read from the
                ' add-in folder.
                myTextPath = myAppPath & "\"
            End If

            mySQLConnectionString = "User ID=" & mySQLUserName & ";Password=" & mySQLPwd & ";Persist Security Info=False;Integrated Security=false;database=" & mySQLDatabase & ";server=" & mySQLServer

        Catch ex As Exception
            If myS IsNot Nothing Then myS.Close()
            MsgBox("Error reading Options.txt file: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Reads one line from myS. It returns the part before the comma and puts the part after it
    ''' into myVal, but only when the line has exactly one comma. For example, "Name,Bob" returns
    ''' "Name" and sets myVal to "Bob". Both "a,b,c" and "abc" return "" and leave myVal unchanged.
    ''' </summary>
    Public Function GetLine(ByRef myVal As String, ByRef myS As StreamReader) As String
        Dim myKey As String = ""
        Dim words() As String
        Dim myNum As Integer
        Dim myRaw As String = myS.ReadLine()

        words = Split(myRaw, ",")
        myNum = UBound(words)

        If myNum = 1 Then
            myKey = words(0)
            myVal = words(1)
        End If

        GetLine = myKey
    End Function

    ''' <summary>
    ''' Returns the value of the custom property myVar as typed, without evaluating expressions, for
    ''' the current configuration. GetVariableValue is the version that returns the evaluated value.
    ''' The name match ignores case. A missing property, or a set with no properties, gives "". Line
    ''' breaks in the value come back as wrapString, so the result fits on a single line.
    ''' </summary>
    Public Function GetVariable(ByVal myVar As String) As String
        Dim myPropMgr As CustomPropertyManager
        Dim myNames As Object
        Dim iCnt As Integer
        Dim valOut As String = ""
        Dim resolvedValOut As String = ""

        ' Drawings have only document-level properties, so myConfig is ignored for them.
        If Part.GetType = swDocumentTypes_e.swDocDRAWING Then
            myPropMgr = Part.Extension.CustomPropertyManager("")
        Else
            myPropMgr = Part.Extension.CustomPropertyManager(myConfig)
        End If
        myNames = myPropMgr.GetNames

        ' GetNames returns Nothing when the property set is empty.
        If myNames Is Nothing Then Return ""

        For iCnt = 0 To UBound(myNames) Step 1
            If myNames(iCnt) = myVar Then
                myPropMgr.Get4(myVar, False, valOut, resolvedValOut)
                Return Replace(valOut, vbCrLf, wrapString)
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as GetVariable, but it returns resolvedValOut, the evaluated value. A property
    ''' that links to another value therefore yields that value instead of the expression.
    ''' </summary>
    Public Function GetVariableValue(ByVal myVar As String) As String
        Dim myPropMgr As CustomPropertyManager
        Dim myNames As Object
        Dim iCnt As Integer
        Dim valOut As String = ""
        Dim resolvedValOut As String = ""

        If Part.GetType = swDocumentTypes_e.swDocDRAWING Then
            myPropMgr = Part.Extension.CustomPropertyManager("")
        Else
            myPropMgr = Part.Extension.CustomPropertyManager(myConfig)
        End If
        myNames = myPropMgr.GetNames

        If myNames Is Nothing Then Return ""

        For iCnt = 0 To UBound(myNames) Step 1
            If myNames(iCnt) = myVar Then
                myPropMgr.Get4(myVar, False, valOut, resolvedValOut)
                Return Replace(resolvedValOut, vbCrLf, wrapString)
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Writes myVar as a text property, updating it if present (name match ignores case) and adding
    ''' it otherwise. It uses the document level for drawings or when addToDocument is True, and the
    ''' current configuration otherwise.
    ''' </summary>
    Public Sub SetVariable(ByVal myVar As String, ByVal myVal As String, Optional ByVal addToDocument As Boolean = False)
        Dim myPropMgr As CustomPropertyManager
        Dim myNames As Object
        Dim iCnt As Integer
        Dim propFound As Integer

        ' A single space replaces an empty value, so an empty input still stores a non-empty
        ' property.
        If myVal = "" Then myVal = " "
        myVal = Replace(myVal, wrapString, vbCrLf)

        If Part.GetType = swDocumentTypes_e.swDocDRAWING Or addToDocument = True Then
            myPropMgr = Part.Extension.CustomPropertyManager("")
        Else
            myPropMgr = Part.Extension.CustomPropertyManager(myConfig)
        End If
        myNames = myPropMgr.GetNames

        If myNames Is Nothing Then
            myPropMgr.Add2(myVar, swCustomInfoType_e.swCustomInfoText, myVal)
        Else
            propFound = -1

            For iCnt = 0 To UBound(myNames)
                If myNames(iCnt) = myVar Then
                    myPropMgr.Set(myVar, myVal)
                    propFound = iCnt
                    Exit For
                End If
            Next

            If propFound = -1 Then
                myPropMgr.Add2(myVar, swCustomInfoType_e.swCustomInfoText, myVal)
            End If
        End If
        ' For a part or assembly whose current configuration is "Default", the same value is also
        ' written at the document level. That inner call passes True, so it does not recurse
        ' again. Its value has already had wrapString replaced by line breaks.
        If Part.GetType <> swDocumentTypes_e.swDocDRAWING And addToDocument = False And myConfig = "Default" Then SetVariable(myVar, myVal, True)
    End Sub

    ''' <summary>
    ''' Looks only at document-level properties, whatever myConfig is set to.
    ''' </summary>
    Public Function VariableExists(ByVal myVar As String) As Boolean
        Dim myPropMgr As CustomPropertyManager
        Dim myNames As Object
        Dim iCnt As Integer

        myPropMgr = Part.Extension.CustomPropertyManager("")
        myNames = myPropMgr.GetNames

        If myNames Is Nothing Then Return False

        For iCnt = 0 To UBound(myNames)
            If myNames(iCnt) = myVar Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Deletes the properties of every configuration of a part or assembly, and leaves
    ''' document-level properties alone. Drawings are left untouched.
    ''' </summary>
    Public Sub DeleteAllConfigProperties(ByVal myDoc As ModelDoc2)
        Dim modConfs As New List(Of String)
        Dim myPropMgr As CustomPropertyManager
        Dim myProps As New List(Of String)
        Dim myNames As Object
        Dim confName As String
        Dim propName As String
        ' Names are copied into lists before deleting, so the loops do not run over the arrays
        ' being changed. myProps is shared across configurations, so each manager is also asked to
        ' delete names collected from earlier configurations.
        If myDoc.GetType <> swDocumentTypes_e.swDocDRAWING Then
            myNames = myDoc.GetConfigurationNames
            If Not myNames Is Nothing Then
                modConfs.AddRange(myNames)
                For Each confName In modConfs
                    myPropMgr = myDoc.Extension.CustomPropertyManager(confName)
                    myNames = myPropMgr.GetNames
                    If Not myNames Is Nothing Then
                        myProps.AddRange(myNames)
                        For Each propName In myProps
                            myPropMgr.Delete(propName)
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes myProp from the document level first. For parts and assemblies it then removes it
    ''' from every configuration.
    ''' </summary>
    Public Sub DeleteProperty(ByVal myDoc As ModelDoc2, ByVal myProp As String)
        Dim modConfs As New List(Of String)
        Dim myNames As Object
        Dim confName As String

        DeleteConfigProperty(myDoc, myProp, "")

        If myDoc.GetType <> swDocumentTypes_e.swDocDRAWING Then
            myNames = myDoc.GetConfigurationNames
            If Not myNames Is Nothing Then
                modConfs.AddRange(myNames)
                For Each confName In modConfs
                    DeleteConfigProperty(myDoc, myProp, confName)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The myConfig parameter hides the global of the same name: "" selects the document level.
    ''' Every property whose name matches myProp, ignoring case, is deleted.
    ''' </summary>
    Public Sub DeleteConfigProperty(ByVal myDoc As ModelDoc2, ByVal myProp As String, ByVal myConfig As String)
        Dim myPropMgr As CustomPropertyManager
        Dim myProps As New List(Of String)
        Dim myNames As Object
        Dim propName As String

        myPropMgr = myDoc.Extension.CustomPropertyManager(myConfig)
        myNames = myPropMgr.GetNames
        If Not myNames Is Nothing Then
            myProps.AddRange(myNames)
            For Each propName In myProps
                If propName = myProp Then
                    myPropMgr.Delete(propName)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Expects Part to be a drawing. It opens the model shown in the first drawing view silently
    ''' and copies each of that model's custom properties, as typed, onto the drawing. It changes
    ''' the global myConfig and leaves it changed.
    ''' </summary>
    Public Sub CopyProperties()
        Dim myView As SolidWorks.Interop.sldworks.View
        Dim myModel As ModelDoc2
        Dim oldModel As ModelDoc2
        Dim refPart As String
        Dim docType As Integer
        Dim errors As Integer
        Dim warnings As Integer
        Dim myPropMgr As CustomPropertyManager
        Dim myNames As Object
        Dim iCnt As Integer
        Dim getValue As String
        Dim myprop As String

        ' In the SolidWorks drawing API, the first "view" returned is the sheet itself, so
        ' GetNextView gives the first real drawing view.
        myView = CObj(Part).GetFirstView()
        If myView Is Nothing Then Exit Sub
        myView = myView.GetNextView

        If myView Is Nothing Then Exit Sub
        refPart = myView.GetReferencedModelName
        If refPart = "" Then
            Exit Sub
        End If

        docType = swDocumentTypes_e.swDocPART
        ' A referenced path containing "SLDASM" opens as an assembly, and every other path opens
        ' as a part.
        If InStr(UCase(refPart), "SLDASM") Then docType = swDocumentTypes_e.swDocASSEMBLY
        myView.LoadModel()
        ' Hiding documents of that type during OpenDoc6 keeps the referenced model from appearing
        ' as a window. Visibility is turned back on right after.
        swApp.DocumentVisible(False, docType)
        myModel = swApp.OpenDoc6(refPart, docType, swOpenDocOptions_e.swOpenDocOptions_Silent, "", errors, warnings)
        swApp.DocumentVisible(True, docType)
        If myModel Is Nothing Then Exit Sub

        oldModel = Part
        myConfig = myView.ReferencedConfiguration
        ' When neither configuration option is on, the model's document-level properties are read
        ' instead of the view's configuration.
        If myManageConfigs = False And myManageDrawingConfigs = False Then myConfig = ""

        myPropMgr = myModel.Extension.CustomPropertyManager(myConfig)
        myNames = myPropMgr.GetNames
        If myNames Is Nothing Then
            Exit Sub
        End If

        ' Part points to the model only while GetVariable reads a value, then goes back to the
        ' drawing. SetVariable therefore writes at the drawing's document level. Line breaks
        ' survive the round trip through wrapString.
        For iCnt = 0 To UBound(myNames) Step 1
            myprop = myNames(iCnt)
            Part = myModel
            getValue = GetVariable(myprop)
            Part = oldModel
            SetVariable(myprop, getValue)
        Next

    End Sub

    ''' <summary>
    ''' Writes Length, Width and Height in millimetres from the body's bounding box, longest first.
    ''' The format comes from myType, which is ByRef and may be changed for the caller.
    ''' </summary>
    Public Sub CalcMassProps(Optional ByRef myType As String = "###0.00")
        Dim myLen As Double
        Dim myWid As Double
        Dim myHei As Double
        Dim tmpVar As Double
        Dim myBox As Object
        Dim myBody As Body2
        Dim iPos As Integer
        Dim myFormat As String

        myFormat = GetVariable("Length")
        ' With a format other than the default, the number of decimal places is copied from the
        ' existing Length value. For example, "12.345" gives iPos=3 and Len=6, so myType becomes
        ' "###0.000". A value with no decimal point, or one ending in a point, leaves myType
        ' unchanged.
        If myFormat <> "" And myType <> "###0.00" Then
            iPos = InStr(myFormat, ".")
            If iPos > 0 And iPos < Len(myFormat) Then
                myType = "###0." & New String("0"c, Len(myFormat) - iPos)
            End If
        End If

        myBody = CObj(Part).Body
        If myBody Is Nothing Then Exit Sub
        ' GetBodyBox returns xmin, ymin, zmin, xmax, ymax and zmax in metres. Each difference
        ' times 1000 gives a size in millimetres.
        myBox = CObj(Part).Body.GetBodyBox
        myLen = Math.Abs(myBox(3) - myBox(0)) * 1000
        myWid = Math.Abs(myBox(4) - myBox(1)) * 1000
        myHei = Math.Abs(myBox(5) - myBox(2)) * 1000

        'sort dimension sizes descending order
        If myHei > myWid Then
            tmpVar = myWid
            myWid = myHei
            myHei = tmpVar
        End If
        ' The three compare-and-swap steps sort the sizes in descending order. For example, L=10,
        ' W=30, H=20: the first check leaves them as they are, the second gives L=30 and W=10, and
        ' the third gives W=20 and H=10.
        If myWid > myLen Then
            tmpVar = myLen
            myLen = myWid
            myWid = tmpVar
        End If
        If myHei > myWid Then
            tmpVar = myWid
            myWid = myHei
            myHei = tmpVar
        End If

        'set variable values
        SetVariable("Length", Format(myLen, myType))
        SetVariable("Width", Format(myWid, myType))
        SetVariable("Height", Format(myHei, myType))

    End Sub

    ''' <summary>
    ''' Returns the folder part of a path including the trailing backslash; for example,
    ''' "C:\a\b.sldprt" gives "C:\a\". A string without a backslash comes back whole.
    ''' </summary>
    Public Function FilePath(ByRef aFile As String) As String
        Dim iPos As Integer
        iPos = InStrRev(aFile, "\")
        If iPos = 0 Then
            FilePath = aFile
        Else
            FilePath = Left(aFile, iPos)
        End If
    End Function

    ''' <summary>
    ''' Returns the text after the last backslash; for example, "C:\a\b.sldprt" gives "b.sldprt". A
    ''' string without a backslash comes back whole.
    ''' </summary>
    Public Function FileTitle(ByRef aFile As String) As String
        Dim iPos As Integer
        iPos = InStrRev(aFile, "\")
        If iPos = 0 Then
            FileTitle = aFile
        Else
            FileTitle = Mid(aFile, iPos + 1)
        End If
    End Function

    ''' <summary>
    ''' Swaps the first two two-character fields and keeps the last two characters. For example,
    ''' "AA/BB/CC" gives "BB/AA/CC", and a four-character last field is cut to its final two
    ''' characters.
    ''' </summary>
    Public Function DateFormat(ByRef inDate As String) As String
        DateFormat = Mid(inDate, 4, 2) & "/" & Left(inDate, 2) & "/" & Right(inDate, 2)
    End Function

    ''' <summary>
    ''' Searches Properties.txt in myTextPath. Each entry has a name line, a type line and a value
    ''' line. TEXT, REAL, COMBINE and DATE entries have one more line (DATABASE four), while LIST and LOOKUP entries
    ''' run to a line starting with $$END. Every LOOKUP block is searched for a "name,initials" line
    ''' matching myPerson; the last match wins, and "" is returned when none matches.
    ''' </summary>
    Public Function GetInitials(ByRef myPerson As String) As String
        Const myVAFile As String = "\Properties.txt"
        Dim myChar As String
        Dim mySearch As String
        Dim myVal As String
        Dim words() As String
        Dim myNum As Integer
        Dim myS As StreamReader = Nothing

        GetInitials = ""
        ' Any error while opening or reading shows a message box. The result stays "" or keeps the
        ' last match found before the error.
        On Error GoTo OpenErr
        myS = New StreamReader(myTextPath & myVAFile, True)
        Do Until myS.Peek = -1
            mySearch = myS.ReadLine()
            ' Only the first line of an entry is checked for blanks or a leading apostrophe. The
            ' lines after it are consumed by position.
            If Left(mySearch, 1) <> "'" And mySearch <> "" Then
                myChar = myS.ReadLine()
                myVal = myS.ReadLine()
                If myChar = "TEXT" Or myChar = "REAL" Or myChar = "COMBINE" Then
                    myChar = myS.ReadLine()
                ElseIf myChar = "LIST" Then
                    ' myChar still holds "LIST" when this check first runs, so at least one line
                    ' is read unless the file has ended.
                    Do Until myS.Peek = -1 Or Left(UCase(myChar), 5) = "$$END"
                        myChar = myS.ReadLine
                    Loop
                ElseIf myChar = "LOOKUP" Then
                    ' A line without a comma, such as "$$END", leaves myChar as read, and that
                    ' ends the loop on the end marker.
                    Do Until myS.Peek = -1 Or Left(UCase(myChar), 5) = "$$END"
                        myChar = myS.ReadLine

                        words = Split(myChar, ",")
                        myNum = UBound(words)
                        If myNum >= 1 Then
                            myChar = words(0)
                            myVal = words(1)
                            If UCase(myChar) = UCase(myPerson) Then GetInitials = myVal
                        End If
                    Loop
                ElseIf myChar = "DATE" Then
                    myChar = myS.ReadLine()
                ElseIf myChar = "DATABASE" Then
                    For myNum = 1 To 4
                        myChar = myS.ReadLine()
                    Next
                End If
            End If
        Loop
        myS.Close()
        Exit Function

OpenErr:
        MsgBox(Err.Description & " : " & myVAFile)
        If myS IsNot Nothing Then myS.Close()
    End Function

    ''' <summary>
    ''' Takes the text before the first dot of the revision string; for example, "31.2.0" gives 31.
    ''' The revision string must contain a dot, because otherwise Left gets a length of -1.
    ''' </summary>
    Public Sub GetSwappVer()
        Dim myRev As String
        Dim iPos As Integer

        myRev = swApp.RevisionNumber
        iPos = InStr(myRev, ".")
        myRev = Left(myRev, iPos - 1)
        swAppVer = CInt(myRev)
    End Sub

    ''' <summary>
    ''' Runs the external numbering program and applies its answer to Part. The returned value is
    ''' Cancel on any failure or when no number comes back, Ignore when the program answers CANCEL,
    ''' and OK when a number was applied.
    ''' </summary>
    Public Function GetPartNumber() As DialogResult
        Dim myNumber As String = ""
        Dim myExt As String = ""
        Dim myResult As DialogResult
        Dim iCnt, numNames As Integer
        Dim IDsOut As Object = Nothing
        Dim namesOut As Object = Nothing
        Dim valuesOut As Object = Nothing
        Dim matName As String = ""
        Dim matDB As String = ""
        Dim massProp As MassProperty
        Dim myS As StreamReader
        Dim myW As StreamWriter
        Dim inN As String
        Dim ee As Exception
        Dim words() As String
        Dim insPath As String
        Dim exitPath As String
        Dim myPartDoc As PartDoc
        Dim appPath As String

        'Check for "Save As" number program
        If Not File.Exists(myNumberExe) Then
            MsgBox("Cannot find part number generator program: " & myNumberExe)
            Return DialogResult.Cancel
        End If

        'clear old output file if necessary
        exitPath = Path.GetDirectoryName(myNumberExe) & "\Output.txt"
        If File.Exists(exitPath) Then
            Try
                File.Delete(exitPath)
            Catch ee
                MsgBox("Couldn't remove previous number information from " & exitPath & vbCrLf & ee.ToString)
                Return DialogResult.Cancel
            End Try
        End If
        insPath = Path.GetDirectoryName(myNumberExe) & "\Input.txt"
        If File.Exists(insPath) Then
            Try
                File.Delete(insPath)
            Catch ee
                MsgBox("Couldn't remove previous number information from " & insPath & vbCrLf & ee.ToString)
                Return DialogResult.Cancel
            End Try
        End If

        'write Input.txt file
        Try
            myW = New StreamWriter(insPath)

            ' Writes every document-level property as "name,value". An error here is ignored, so
            ' the material, weight and type lines are still written.
            Try
                With Part.Extension.CustomPropertyManager("")
                    numNames = .GetAll(namesOut, IDsOut, valuesOut)
                    If numNames > 0 Then
                        For iCnt = 1 To numNames Step 1
                            myW.WriteLine(namesOut(iCnt - 1) & "," & valuesOut(iCnt - 1))
                        Next
                    End If
                End With
            Catch ee
            End Try

            If Part.GetType = swDocumentTypes_e.swDocPART Then
                myPartDoc = Part
                matName = myPartDoc.GetMaterialPropertyName2("", matDB)
                myW.WriteLine("SWMaterial," & matName)
                myW.WriteLine("MaterialLib," & matDB)
            End If

            If Part.GetType = swDocumentTypes_e.swDocPART Or Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                massProp = Part.Extension.CreateMassProperty
                ' With system units off, Mass is reported in the document's units before being
                ' rounded to two decimals.
                massProp.UseSystemUnits = False
                myW.WriteLine("SWWeight," & Math.Round(massProp.Mass, 2))
            End If

            ' PartType is written as the numeric swDocumentTypes_e value.
            myW.WriteLine("PartType," & Part.GetType)
            myW.Close()
        Catch ee
            MsgBox("Error in generating part number: " & ee.Message)
            Return DialogResult.Cancel
        End Try

        'Run number generation program
        Try
            ' The path is quoted so it can contain spaces, and Shell waits until the program exits
            ' before Output.txt is read.
            Shell("""" & myNumberExe & """", AppWinStyle.NormalFocus, True)
        Catch ee
            MsgBox("Error in generating part number: " & ee.Message)
            Return DialogResult.Cancel
        End Try

        ' The starting folder is the document's own folder unless it is unsaved or a virtual save.
        ' Otherwise it is the last folder stored in the user's settings, or the current working
        ' directory if none is stored.
        If Part.GetPathName <> "" And Not isVirtualSave Then
            myLocation = FilePath(Part.GetPathName)
        Else
            appPath = swApp.GetCurrentWorkingDirectory()
            myLocation = GetSetting("Properties", "Settings", "Path", appPath)
        End If

        'Get response from output file
        Try
            If File.Exists(exitPath) Then
                myS = New StreamReader(exitPath)
                Do While Not myS.EndOfStream
                    inN = myS.ReadLine()
                    words = Split(inN, ",")
                    ' Only lines with exactly one comma count. Number and Location are kept, and
                    ' every other key is written as a property through SetVariable.
                    If UBound(words) = 1 Then
                        If words(0) = "Number" Then
                            myNumber = words(1)
                        ElseIf words(0) = "Location" Then
                            myLocation = words(1)
                            If Right(myLocation, 1) <> "\" Then myLocation &= "\"
                        Else
                            SetVariable(words(0), words(1))
                        End If
                        ' This If is separate, so SWMaterial is both stored as a property by the
                        ' Else above and applied as the part's material from the myMaterialLib
                        ' library.
                        If words(0) = "SWMaterial" And Part.GetType = swDocumentTypes_e.swDocPART And words(1) <> "" Then
                            myPartDoc = Part
                            myPartDoc.SetMaterialPropertyName2("", myMaterialLib, words(1))
                        End If
                    End If
                Loop
                myS.Close()
            End If
        Catch ee
            MsgBox("Error in generating part number: " & ee.Message)
            Return DialogResult.Cancel
        End Try

        If myNumber = "" Then
            GetPartNumber = DialogResult.Cancel
            Exit Function
        ElseIf myNumber = "CANCEL" Then
            GetPartNumber = DialogResult.Ignore
            Exit Function
        End If

        'Set default file location
        If Not myHideSaveDialog And ((Not isVirtual And Not isVirtualSave) Or isVirtualSave) Then
            Dim myDialog As New FolderBrowserDialog
            myDialog.SelectedPath = myLocation
            Do
                myResult = myDialog.ShowDialog()
                ' When the dialog is closed without OK, the program is run again with the number
                ' as its argument before returning Cancel.
                If myResult <> DialogResult.OK Then
                    Try
                        Shell("""" & myNumberExe & """ " & myNumber, AppWinStyle.NormalFocus, True)
                    Catch ee
                    End Try
                    Return DialogResult.Cancel
                End If
                myLocation = myDialog.SelectedPath
                If Right(myLocation, 1) <> "\" Then myLocation &= "\"
                ' The loop repeats until the chosen folder contains myFolderMustInclude, or the
                ' setting is empty.
                If myFolderMustInclude = "" Then
                    Exit Do
                ElseIf InStr(myLocation, myFolderMustInclude) > 0 Then
                    Exit Do
                End If
                MsgBox("The location must be inside the Vault folder """ & myFolderMustInclude & """")
            Loop
        End If

        SetVariable("Number", myNumber)
        inN = myNumber

        ' A normal document gets the full path folder+number+extension as its Save As name. A
        ' virtual save only records that path in myVirtualFileName. A virtual component not being
        ' saved gets the number as its title and in myVirtualNumber.
        If Not isVirtual And Not isVirtualSave Then
            If Part.GetType = swDocumentTypes_e.swDocPART Then myExt = ".SLDPRT"
            If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then myExt = ".SLDASM"
            If Part.GetType = swDocumentTypes_e.swDocDRAWING Then myExt = ".SLDDRW"
            inN = myLocation & inN & myExt
            swApp.SetCurrentWorkingDirectory(myLocation)
            SaveSetting("Properties", "Settings", "Path", myLocation)

            ' With myPromptForFilename on, no Save As name is set, so the overwrite check is
            ' skipped too.
            If Not myPromptForFilename Then
                If File.Exists(inN) Then
                    myResult = MessageBox.Show("Warning! File " & inN & " already exists. Do you want to overwrite it?", "Overwrite File?", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                    If myResult = DialogResult.No Then
                        GetPartNumber = DialogResult.Cancel
                        Exit Function
                    End If
                End If
                Part.SetSaveAsFileName(inN)
            End If
        ElseIf isVirtualSave Then
            If Part.GetType = swDocumentTypes_e.swDocPART Then myExt = ".SLDPRT"
            If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then myExt = ".SLDASM"
            If Part.GetType = swDocumentTypes_e.swDocDRAWING Then myExt = ".SLDDRW"
            inN = myLocation & inN & myExt
            swApp.SetCurrentWorkingDirectory(myLocation)
            SaveSetting("Properties", "Settings", "Path", myLocation)
            myVirtualFileName = inN
        Else
            Part.SetTitle2(inN)
            myVirtualNumber = inN
        End If

        GetPartNumber = DialogResult.OK
    End Function

End Module
