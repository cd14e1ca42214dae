' Implements the property options dialog: it loads option values into its controls, lets the user
' browse for related files, and validates and commits the edited values when the form closes with
' OK. Populate is the one path that moves a clsPropertyOptions object into the controls; it is fed
' by an XML options file (btnOpen), a legacy comma-separated text file (ReadOptionsFile via
' btnImport) or any outside caller. FormClosing runs the reverse path: it checks the inputs,
' copies them into the shared mdlProperties globals, serializes those globals to the options XML
' file and records both file paths in per-user settings. Option Compare Text makes every String
' "=" and "<>" below case-insensitive.
Option Compare Text
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class frmPropertyOptions



    ''' <summary>
    ''' Seeds the dialog with the folder and name already in tFile so the user starts where the
    ''' current definitions file lives; cancelling the dialog leaves tFile unchanged.
    ''' </summary>
    Private Sub btnBrowse_Click(sender As Object, e As System.EventArgs) Handles btnBrowse.Click
        Dim myFile As System.Windows.Forms.OpenFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        myFile = New System.Windows.Forms.OpenFileDialog
        myFile.Filter = "XML Files (*.xml)|*.xml"


        If Me.tFile.Text <> "" Then
            myFile.InitialDirectory = System.IO.Path.GetDirectoryName(Me.tFile.Text)
            myFile.FileName = System.IO.Path.GetFileName(Me.tFile.Text)
        End If
        myResult = myFile.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.tFile.Text = myFile.FileName
    End Sub

    ''' <summary>
    ''' Validates the form and commits it to mdlProperties; any check that fails sets e.Cancel so
    ''' the form stays open for correction.
    ''' </summary>
    Private Sub frmPropertyOptions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing with any result other than OK skips every check and commits nothing, so Cancel
        ' discards edits.
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        If Me.tFile.Text = "" Then
            MsgBox("You must enter a valid filename for the Property Definitions File.")
            e.Cancel = True
            Exit Sub
        End If
        If System.IO.File.Exists(Me.tFile.Text) = False Then
            MsgBox("Cannot find the Property Definitions File.")
            e.Cancel = True
            Exit Sub
        End If

        ' The definitions file must deserialize before anything else is accepted. The globals
        ' change only after a successful parse and the checks below.
        Dim myDefs As New clsPropertyDefinitions
        ' The definitions file is parsed into a local object first, so a malformed file cancels
        ' the close before any global is touched; the inner Finally closes the reader even when
        ' Deserialize throws.
        Try
            Dim myDefSer As System.Xml.Serialization.XmlSerializer
            Dim myStream As StreamReader
            myDefSer = New System.Xml.Serialization.XmlSerializer(GetType(clsPropertyDefinitions))
            myStream = New StreamReader(Me.tFile.Text)
            Try
                myDefs = myDefSer.Deserialize(myStream)
            Finally
                myStream.Close()
            End Try
        Catch ex As Exception
            MsgBox("Unable to read the Property Definitions File.")
            e.Cancel = True
            Exit Sub
        End Try

        ' The numbering program path is required only when numbering is on and the executable
        ' option (RadioButton1) is chosen; the text file option (RadioButton2) needs its part
        ' numbers file instead.
        If Me.RadioButton1.Checked And Me.chkNumbering.Checked And Me.tNumberExe.Text = "" Then
            MsgBox("Please choose the Part Numbering Program.")
            e.Cancel = True
            Exit Sub
        End If
        If Me.RadioButton2.Checked And Me.chkNumbering.Checked And Me.tNumbersTxt.Text = "" Then
            MsgBox("Please choose the Part Numbering text file.")
            e.Cancel = True
            Exit Sub
        End If

        Dim myVariables() As String
        Dim myProperties() As String
        ' Each line of the two boxes is one entry, and entries pair by position. An empty box
        ' still yields one empty element, and a trailing line break adds one: "A<CR><LF>B" against
        ' "X<CR><LF>Y<CR><LF>" gives UBound 1 against 2 and is rejected.
        myVariables = Split(Me.tEPDMVariables.Text, vbCrLf, , CompareMethod.Text)
        myProperties = Split(Me.tEPDMProperties.Text, vbCrLf, , CompareMethod.Text)
        If Not myVariables Is Nothing And Not myProperties Is Nothing Then
            If UBound(myVariables) <> UBound(myProperties) Then
                MsgBox("The number of EPDM Variables does not match the number of custom properties.")
                e.Cancel = True
                Exit Sub
            End If
        End If

        ' From here on the globals are overwritten; later failures while writing the options file
        ' do not roll these assignments back.
        mdlProperties.myPropertyDefinitionsFile = Me.tFile.Text
        mdlProperties.myPropertyDefs = myDefs
        mdlProperties.myPropertyOptions.EnableProperties = Me.chkEnableAddin.Checked
        mdlProperties.myPropertyOptions.ManageConfigs = Me.chkManageConfigs.Checked
        mdlProperties.myIgnoreConfigs = Me.chkIgnoreConfigs.Checked
        mdlProperties.myPropertyOptions.RemoveAllConfigProperties = Me.chkRemoveAllConfigProps.Checked
        Dim myRemoves() As String
        ' The removal list is rebuilt from scratch on every close rather than merged, so deleted
        ' lines really disappear; the same Clear then AddRange pattern is used for the EPDM lists
        ' below.
        mdlProperties.myPropertyOptions.RemoveProperties.Clear()
        myRemoves = Split(Me.tRemoveProps.Text, vbCrLf, , CompareMethod.Text)
        If Not myRemoves Is Nothing Then
            mdlProperties.myPropertyOptions.RemoveProperties.AddRange(myRemoves)
        End If
        mdlProperties.myPropertyOptions.AvoidVirtualParts = Me.chkAvoidVirtual.Checked
        mdlProperties.myPropertyOptions.AvoidCopyProperties = Me.chkAvoidCopyProperties.Checked
        mdlProperties.myPropertyOptions.UseNumbering = Me.chkNumbering.Checked
        ' Only the chosen numbering source is kept; the other source's paths are blanked, which is
        ' what lets Populate pick the right radio button when these options are loaded again.
        If Me.RadioButton1.Checked = True Then
            mdlProperties.myPropertyOptions.NumberExe = Me.tNumberExe.Text
        Else
            mdlProperties.myPropertyOptions.NumberExe = ""
        End If
        ' The three prefixes are written only in text file mode and, unlike the file paths, are
        ' left as they were when the executable mode is chosen.
        If Me.RadioButton2.Checked = True Then
            mdlProperties.myPropertyOptions.NumberTxt = Me.tNumbersTxt.Text
            mdlProperties.myPropertyOptions.AssyNumberTxt = Me.tAssyNumbers.Text
            mdlProperties.myPropertyOptions.DrawNumberTxt = Me.tDrawingNumbers.Text
            mdlProperties.myPropertyOptions.PartPrefix = Me.tPartPrefix.Text
            mdlProperties.myPropertyOptions.AssyPrefix = Me.tAssyPrefix.Text
            mdlProperties.myPropertyOptions.DrawingPrefix = Me.tDrawPrefix.Text
        Else
            mdlProperties.myPropertyOptions.NumberTxt = ""
            mdlProperties.myPropertyOptions.AssyNumberTxt = ""
            mdlProperties.myPropertyOptions.DrawNumberTxt = ""
        End If
        mdlProperties.myPropertyOptions.FileNameIncDesc = Me.chkAppendDesc.Checked
        mdlProperties.myPropertyOptions.PromptForFilename = Me.chkPromptFilename.Checked
        mdlProperties.myPropertyOptions.FolderMustInclude = Me.tFoldermustInclude.Text
        mdlProperties.myPropertyOptions.DontRunImmediately = Me.chkDontRunImmediately.Checked
        mdlProperties.myPropertyOptions.WrapString = Me.tWrapString.Text
        ' A blank wrap string falls back to "$$", the same default Populate and ReadOptionsFile
        ' apply.
        If mdlProperties.myPropertyOptions.WrapString = "" Then mdlProperties.myPropertyOptions.WrapString = "$$"
        mdlProperties.myPropertyOptions.DropDownLength = Me.NumericUpDown1.Value
        mdlProperties.myPropertyOptions.HideForm = Me.chkHideForm.Checked
        mdlProperties.myPropertyOptions.HideDrawingDialog = Me.chkHideDrawings.Checked
        mdlProperties.myPropertyOptions.HidePartDialog = Me.chkHideParts.Checked
        mdlProperties.myPropertyOptions.ManageDrawingConfigs = Me.chkDrawingConfigs.Checked
        mdlProperties.myPropertyOptions.AllowCancel = Me.chkAllowCancel.Checked
        mdlProperties.myPropertyOptions.SQLConnectionString = Me.tSQL.Text
        ' The variables and properties lists are stored as parallel lists, matched earlier by
        ' count, so index n of one names the counterpart of index n in the other.
        mdlProperties.myPropertyOptions.EPDMVariables.Clear()
        If Not myRemoves Is Nothing Then
            mdlProperties.myPropertyOptions.EPDMVariables.AddRange(myVariables)
        End If
        mdlProperties.myPropertyOptions.EPDMProperties.Clear()
        If Not myRemoves Is Nothing Then
            mdlProperties.myPropertyOptions.EPDMProperties.AddRange(myProperties)
        End If

        ' The options are saved to the path in tOptionsFile. An existing file is deleted only
        ' after the user answers Yes; answering No returns without setting e.Cancel, so the form
        ' still closes with the globals already updated but no file written and no settings saved.
        Dim myOptionsFile As String
        myOptionsFile = Me.tOptionsFile.Text
        Dim myRes As System.Windows.Forms.DialogResult
        If System.IO.File.Exists(myOptionsFile) Then
            myRes = System.Windows.Forms.MessageBox.Show("Overwrite Options File " & myOptionsFile & "?",
                                                            "Overwrite File", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If myRes = System.Windows.Forms.DialogResult.No Then
                Exit Sub
            Else
                Try
                    System.IO.File.Delete(myOptionsFile)
                Catch ex As Exception
                    MsgBox("Unable to overwrite file " & myOptionsFile)
                    Exit Sub
                End Try
            End If
        End If
        Dim myWriter As StreamWriter
        Dim mySer As XmlSerializer
        ' A failure creating the writer skips the settings save below; a failure inside Serialize
        ' is only shown, after which the writer is closed and the paths are still saved.
        Try
            myWriter = New StreamWriter(myOptionsFile)
            mySer = New XmlSerializer(GetType(clsPropertyOptions))
            Try
                mySer.Serialize(myWriter, mdlProperties.myPropertyOptions)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            myWriter.Close()
            Me.tOptionsFile.Text = myOptionsFile
        Catch ex As Exception
            MsgBox("Error writing to Property Options File " & myOptionsFile)
            Exit Sub
        End Try
        ' SaveSetting stores both paths in the per-user Visual Basic settings store, where the
        ' next session can read them back.
        Call SaveSetting("DraleFen", "PropertySettings", "PropertyDefinitionsFile", 
                         Me.tFile.Text)
        Call SaveSetting("DraleFen", "PropertySettings", "PropertyOptionsFile", 
                         Me.tOptionsFile.Text)
        mdlProperties.myPropertyDefinitionsFile = Me.tFile.Text
        mdlProperties.myPropertyOptionsFile = Me.tOptionsFile.Text
    End Sub

    ''' <summary>
    ''' Copies every field of inOptions into its control. It only fills the form; nothing reaches
    ''' mdlProperties until the form closes with OK.
    ''' </summary>
    Public Sub Populate(ByVal inOptions As clsPropertyOptions)
        Me.chkEnableAddin.Checked = inOptions.EnableProperties
        Me.chkManageConfigs.Checked = inOptions.ManageConfigs
        ' The ignore-configs box is taken from the module global rather than from inOptions,
        ' mirroring FormClosing, which stores it in mdlProperties.myIgnoreConfigs instead of in
        ' the options object.
        Me.chkIgnoreConfigs.Checked = mdlProperties.myIgnoreConfigs
        Me.chkRemoveAllConfigProps.Checked = inOptions.RemoveAllConfigProperties
        ' Lists become one entry per line, which is the format FormClosing splits on vbCrLf, so a
        ' load and save round trip keeps the entries.
        Me.tRemoveProps.Text = Join(inOptions.RemoveProperties.ToArray, vbCrLf)
        Me.chkAvoidVirtual.Checked = inOptions.AvoidVirtualParts
        Me.chkAvoidCopyProperties.Checked = inOptions.AvoidCopyProperties
        ' Setting the box raises chkNumbering_CheckedChanged, which enables or disables grpNumbers.
        Me.chkNumbering.Checked = inOptions.UseNumbering

        ' The executable wins when both paths are set. When both are empty, neither radio button
        ' is touched and the form keeps whichever one was already selected.
        If inOptions.NumberExe <> "" Then
            Me.RadioButton1.Checked = True
        ElseIf inOptions.NumberTxt <> "" Then
            Me.RadioButton2.Checked = True
        End If
        Me.tNumberExe.Text = inOptions.NumberExe
        Me.tNumbersTxt.Text = inOptions.NumberTxt
        Me.tAssyNumbers.Text = inOptions.AssyNumberTxt
        Me.tDrawingNumbers.Text = inOptions.DrawNumberTxt
        Me.tPartPrefix.Text = inOptions.PartPrefix
        Me.tAssyPrefix.Text = inOptions.AssyPrefix
        Me.tDrawPrefix.Text = inOptions.DrawingPrefix


        Me.chkAppendDesc.Checked = inOptions.FileNameIncDesc
        Me.chkPromptFilename.Checked = inOptions.PromptForFilename
        Me.tFoldermustInclude.Text = inOptions.FolderMustInclude
        Me.chkDontRunImmediately.Checked = inOptions.DontRunImmediately
        Me.tWrapString.Text = inOptions.WrapString
        If Me.tWrapString.Text = "" Then Me.tWrapString.Text = "$$"
        ' Clamps into 1 to 100 before assigning, because a NumericUpDown throws if Value is set
        ' outside its range; for example, the 0 that ReadOptionsFile uses as a default is shown as
        ' 1, and 250 as 100.
        Me.NumericUpDown1.Value = Math.Max(1, Math.Min(100, inOptions.DropDownLength))
        Me.chkHideForm.Checked = inOptions.HideForm
        Me.chkHideDrawings.Checked = inOptions.HideDrawingDialog
        Me.chkHideParts.Checked = inOptions.HidePartDialog
        Me.chkDrawingConfigs.Checked = inOptions.ManageDrawingConfigs
        Me.chkAllowCancel.Checked = inOptions.AllowCancel
        Me.tSQL.Text = inOptions.SQLConnectionString
        Me.tEPDMVariables.Text = Join(inOptions.EPDMVariables.ToArray, vbCrLf)
        Me.tEPDMProperties.Text = Join(inOptions.EPDMProperties.ToArray, vbCrLf)
    End Sub

    ''' <summary>
    ''' The text boxes start from the paths held in mdlProperties, so the dialog reopens on the
    ''' files last committed.
    ''' </summary>
    Private Sub frmPropertyOptions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.tFile.Text = mdlProperties.myPropertyDefinitionsFile
        Me.tOptionsFile.Text = mdlProperties.myPropertyOptionsFile
    End Sub

    ''' <summary>
    ''' Loads an XML options file into the controls only. tOptionsFile changes only after a
    ''' successful parse, so a bad file leaves both the form and the shown path as they were.
    ''' </summary>
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        Dim myFile As System.Windows.Forms.OpenFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        myFile = New System.Windows.Forms.OpenFileDialog
        myFile.Filter = "XML Files (*.xml)|*.xml"


        If Me.tOptionsFile.Text <> "" Then
            myFile.InitialDirectory = System.IO.Path.GetDirectoryName(Me.tOptionsFile.Text)
            myFile.FileName = System.IO.Path.GetFileName(Me.tOptionsFile.Text)
        End If
        myResult = myFile.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim myOptionsFile As String = myFile.FileName
        Try
            Dim myOptions As New clsPropertyOptions
            Dim mySer As System.Xml.Serialization.XmlSerializer
            Dim myStream As StreamReader
            mySer = New System.Xml.Serialization.XmlSerializer(GetType(clsPropertyOptions))
            myStream = New StreamReader(myOptionsFile)
            Try
                myOptions = mySer.Deserialize(myStream)
            Finally
                myStream.Close()
            End Try
            ' Populate runs inside the Try, so an exception while filling the controls is reported
            ' as a read error too.
            Me.Populate(myOptions)
            Me.tOptionsFile.Text = myOptionsFile
        Catch ex As Exception
            MsgBox("Error reading Property Options File " & myOptionsFile)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Saves mdlProperties.myPropertyOptions as it currently stands, not the unsaved contents of
    ''' the controls; control edits reach that object only when the form closes with OK.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Dim myFile As System.Windows.Forms.SaveFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        myFile = New System.Windows.Forms.SaveFileDialog
        myFile.Filter = "XML Files (*.xml)|*.xml"


        If Me.tOptionsFile.Text <> "" Then
            myFile.InitialDirectory = System.IO.Path.GetDirectoryName(Me.tOptionsFile.Text)
            myFile.FileName = System.IO.Path.GetFileName(Me.tOptionsFile.Text)
        End If
        myResult = myFile.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        ' Uses the same confirm, delete and write sequence as FormClosing, but a No answer here
        ' simply abandons the save.
        Dim myOptionsFile As String = myFile.FileName
        If System.IO.File.Exists(myOptionsFile) Then
            myResult = System.Windows.Forms.MessageBox.Show("Overwrite Options File " & myOptionsFile & "?",
                            "Overwrite File", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If myResult = System.Windows.Forms.DialogResult.No Then
                Exit Sub
            Else
                Try
                    System.IO.File.Delete(myOptionsFile)
                Catch ex As Exception
                    MsgBox("Unable to overwrite file " & myOptionsFile)
                    Exit Sub
                End Try
            End If
        End If
        Dim myWriter As StreamWriter
        Dim mySer As XmlSerializer
        Try
            myWriter = New StreamWriter(myOptionsFile)
            mySer = New XmlSerializer(GetType(clsPropertyOptions))
            Try
                mySer.Serialize(myWriter, mdlProperties.myPropertyOptions)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            myWriter.Close()
            Me.tOptionsFile.Text = myOptionsFile
        Catch ex As Exception
            MsgBox("Error writing to Property Options File " & myOptionsFile)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Picks the external numbering program. Like the other browse buttons, it seeds the dialog
    ''' from the current path and leaves the box untouched on cancel.
    ''' </summary>
    Private Sub btnNumber_Click(sender As Object, e As EventArgs) Handles btnNumber.Click
        Dim myFile As System.Windows.Forms.OpenFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        myFile = New System.Windows.Forms.OpenFileDialog
        myFile.Filter = "Executable Files (*.exe)|*.exe"


        If Me.tNumberExe.Text <> "" Then
            myFile.InitialDirectory = System.IO.Path.GetDirectoryName(Me.tNumberExe.Text)
            myFile.FileName = System.IO.Path.GetFileName(Me.tNumberExe.Text)
        End If
        myResult = myFile.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.tNumberExe.Text = myFile.FileName
    End Sub

    ''' <summary>
    ''' Numbering controls in grpNumbers stay usable only while numbering is on; Populate triggers
    ''' this handler when it sets chkNumbering.
    ''' </summary>
    Private Sub chkNumbering_CheckedChanged(sender As Object, e As EventArgs) Handles chkNumbering.CheckedChanged
        Me.grpNumbers.Enabled = Me.chkNumbering.Checked
    End Sub

    ''' <summary>
    ''' Selects the part numbers text file used in text file numbering mode.
    ''' </summary>
    Private Sub btnNumbersTxt_Click(sender As Object, e As EventArgs) Handles btnNumbersTxt.Click
        Dim myFile As System.Windows.Forms.OpenFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        myFile = New System.Windows.Forms.OpenFileDialog
        myFile.Filter = "Text Files (*.txt)|*.txt"


        If Me.tNumbersTxt.Text <> "" Then
            myFile.InitialDirectory = System.IO.Path.GetDirectoryName(Me.tNumbersTxt.Text)
            myFile.FileName = System.IO.Path.GetFileName(Me.tNumbersTxt.Text)
        End If
        myResult = myFile.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.tNumbersTxt.Text = myFile.FileName
    End Sub

    ''' <summary>
    ''' Selects the assembly numbers text file used in text file numbering mode.
    ''' </summary>
    Private Sub btnAssyNumbers_Click(sender As Object, e As EventArgs) Handles btnAssyNumbers.Click
        Dim myFile As System.Windows.Forms.OpenFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        myFile = New System.Windows.Forms.OpenFileDialog
        myFile.Filter = "Text Files (*.txt)|*.txt"


        If Me.tAssyNumbers.Text <> "" Then
            myFile.InitialDirectory = System.IO.Path.GetDirectoryName(Me.tAssyNumbers.Text)
            myFile.FileName = System.IO.Path.GetFileName(Me.tAssyNumbers.Text)
        End If
        myResult = myFile.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.tAssyNumbers.Text = myFile.FileName
    End Sub

    ''' <summary>
    ''' Selects the drawing numbers text file used in text file numbering mode.
    ''' </summary>
    Private Sub btnDrawingNumbers_Click(sender As Object, e As EventArgs) Handles btnDrawingNumbers.Click
        Dim myFile As System.Windows.Forms.OpenFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        myFile = New System.Windows.Forms.OpenFileDialog
        myFile.Filter = "Text Files (*.txt)|*.txt"


        If Me.tDrawingNumbers.Text <> "" Then
            myFile.InitialDirectory = System.IO.Path.GetDirectoryName(Me.tDrawingNumbers.Text)
            myFile.FileName = System.IO.Path.GetFileName(Me.tDrawingNumbers.Text)
        End If
        myResult = myFile.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        Me.tDrawingNumbers.Text = myFile.FileName

    End Sub


    ''' <summary>
    ''' Parses a legacy text options file of "KEY,value" lines into a new clsPropertyOptions and
    ''' passes it to Populate. Only the form is filled; the globals are unchanged until closing with
    ''' OK.
    ''' </summary>
    Private Sub ReadOptionsFile(ByVal myFile As String)

        Dim sr As StreamReader
        Dim s As String
        Dim ss() As String
        Dim temp As String = ""
        Dim i As Integer
        Dim myResult As Windows.Forms.DialogResult
        Dim props As New clsPropertyOptions
        Dim SQLUserName As String = ""
        Dim SQLPwd As String = ""
        Dim SQLDatabase As String = ""
        Dim SQLServer As String = ""

        ' These defaults apply to any key the file omits. ManageConfigs is assigned twice and ends
        ' up True, and DropDownLength stays 0, which Populate shows as 1.
        props.EnableProperties = True
        Try
            props.WrapString = "$$"
            props.ManageConfigs = False
            props.IgnoreProperties = False
            props.PartPrefix = ""
            props.AssyPrefix = ""
            props.DrawingPrefix = ""
            props.FileNameIncDesc = False
            props.PromptForFilename = False
            props.FolderMustInclude = ""
            props.NumberExe = ""
            props.DropDownLength = 0
            props.HideForm = False
            props.HideSaveDialog = False
            props.HideDrawingDialog = False
            props.HidePartDialog = False
            props.AvoidCopyProperties = False
            props.AllowCancel = False
            props.RemoveProperties.Clear()
            props.AvoidVirtualParts = False
            props.RemoveAllConfigProperties = False
            props.ManageConfigs = True
            props.ManageDrawingConfigs = False
            props.DropDownLength = 0

            ' myAppPath is the folder of the running assembly with a trailing backslash. It
            ' replaces ".\" in the program path below and is also where btnImport starts browsing.
            myAppPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) & "\"
            ' The True argument lets the reader detect the encoding from a byte order mark.
            sr = New StreamReader(myFile, True)
            Do Until sr.EndOfStream
                s = Trim(sr.ReadLine)
                If s <> "" Then
                    ' A line whose first character is an apostrophe is a whole-line comment;
                    ' elsewhere, everything after the first apostrophe is dropped as a trailing
                    ' comment.
                    If Strings.Left(s, 1) <> "'" Then
                        ' Only the text before the first apostrophe and the first two comma fields
                        ' are used. "WRAPSTRING,##  'note" keeps "##  " with its spaces, and
                        ' "FolderMustInclude,a,b" keeps only "a".
                        ss = Split(s, "'")
                        s = ss(0)
                        ss = Split(s, ",")
                        ' A line with no comma has nothing to assign and jumps to nxtmember, the
                        ' end of the loop body.
                        If UBound(ss) < 1 Then GoTo nxtmember
                        Try
                            ' Val reads the leading number and gives 0 for text, so every flag
                            ' below is True only for the value 1: "HideForm,1" sets True, while
                            ' "HideForm,2" or "HideForm,yes" set False.
                            i = Val(ss(1))
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try


                        ' Keys are compared case-insensitively because of Option Compare Text, so
                        ' "ManageConfigs" matches "MANAGECONFIGS". Unknown keys are ignored, and a
                        ' key repeated later overrides the earlier value.
                        If ss(0) = "MANAGECONFIGS" Then props.ManageConfigs = IIf(i = 1, True, False)
                        If ss(0) = "COPYCONFIGPROPSTODRAWING" Then props.ManageDrawingConfigs = IIf(i = 1, True, False)
                        If ss(0) = "WRAPSTRING" Then props.WrapString = ss(1)
                        If ss(0) = "PARTNUMBERPREFIX" Then props.PartPrefix = ss(1)
                        If ss(0) = "ASSYNUMBERPREFIX" Then props.AssyPrefix = ss(1)
                        If ss(0) = "DRAWINGNUMBERPREFIX" Then props.DrawingPrefix = ss(1)
                        If ss(0) = "FolderMustInclude" Then props.FolderMustInclude = ss(1)
                        If ss(0) = "FileNameIncludesDescription" Then props.FileNameIncDesc = IIf(i = 1, True, False)
                        If ss(0) = "PromptForFilename" Then props.PromptForFilename = IIf(i = 1, True, False)
                        If ss(0) = "HideForm" Then props.HideForm = IIf(i = 1, True, False)
                        If ss(0) = "HideSaveDialog" Then props.HideSaveDialog = IIf(i = 1, True, False)
                        If ss(0) = "HideDrawingDialog" Then props.HideDrawingDialog = IIf(i = 1, True, False)
                        If ss(0) = "HidePartDialog" Then props.HidePartDialog = IIf(i = 1, True, False)
                        If ss(0) = "AvoidCopyProperties" Then props.AvoidCopyProperties = IIf(i = 1, True, False)
                        If ss(0) = "AllowCancel" Then props.AllowCancel = IIf(i = 1, True, False)
                        If ss(0) = "NUMBERPROGRAM" Then props.NumberExe = ss(1)
                        ' CInt throws on non-numeric text, which jumps to the outer Catch and
                        ' abandons the whole import, so nothing is populated.
                        If ss(0) = "DROPDOWNLENGTH" Then props.DropDownLength = CInt(ss(1))
                        ' RemoveProperty, EPDMVariable and EPDMProperty may repeat; each
                        ' occurrence appends in file order, which is what keeps the variable and
                        ' property lists paired by position.
                        If ss(0) = "RemoveProperty" Then props.RemoveProperties.Add(ss(1))
                        If ss(0) = "RemoveALLConfigProperties" Then props.RemoveAllConfigProperties = IIf(i = 1, True, False)
                        If ss(0) = "AvoidVirtualParts" Then props.AvoidVirtualParts = IIf(i = 1, True, False)
                        If ss(0) = "IgnoreProperties" Then props.IgnoreProperties = IIf(i = 1, True, False)
                        ' The four SQL parts are only collected here; they are combined into one
                        ' connection string after the loop.
                        If ss(0) = "SQLUserName" Then SQLUserName = ss(1)
                        If ss(0) = "SQLPwd" Then SQLPwd = ss(1)
                        If ss(0) = "SQLDatabase" Then SQLDatabase = ss(1)
                        If ss(0) = "SQLServer" Then SQLServer = ss(1)
                        If ss(0) = "EPDMVariable" Then props.EPDMVariables.Add(ss(1))
                        If ss(0) = "EPDMProperty" Then props.EPDMProperties.Add(ss(1))
                    End If
                End If
nxtmember:
            Loop
            sr.Close()

            ' Every ".\" in the program path is replaced, ignoring case: ".\num.exe" becomes the
            ' assembly folder followed by "num.exe".
            props.NumberExe = Replace(props.NumberExe, ".\", myAppPath, 1, -1, CompareMethod.Text)

            ' Numbering is switched on when a program is named; otherwise UseNumbering keeps
            ' whatever the new object holds.
            If props.NumberExe <> "" Then
                props.UseNumbering = True
            End If
            ' The connection string is always built, so parts missing from the file appear as
            ' empty values rather than being left out.
            props.SQLConnectionString = "User ID=" & SQLUserName & ";Password=" & SQLPwd &
                ";Persist Security Info=False;Integrated Security=false;database=" & SQLDatabase &
                ";server=" & SQLServer
            Me.Populate(props)
        Catch ex As Exception
            ' Any failure, including a missing file or a bad DROPDOWNLENGTH, closes the reader if
            ' it was opened and leaves the form as it was.
            If Not sr Is Nothing Then sr.Close()
            MsgBox("Error reading Options.txt file: " & ex.ToString)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Imports a legacy text options file, starting the browse in myAppPath, and hands the chosen
    ''' file to ReadOptionsFile.
    ''' </summary>
    Private Sub btnImport_Click(sender As Object, e As EventArgs) Handles btnImport.Click
        Dim FileOpener As System.Windows.Forms.OpenFileDialog
        Dim myResult As System.Windows.Forms.DialogResult

        FileOpener = New System.Windows.Forms.OpenFileDialog
        FileOpener.Filter = "Text Files (*.txt)|*.txt"
        FileOpener.InitialDirectory = myAppPath


        myResult = FileOpener.ShowDialog

        If myResult <> Windows.Forms.DialogResult.OK Then Exit Sub

        ReadOptionsFile(FileOpener.FileName)

    End Sub
End Class
