' Builds a custom-property entry dialog for the active SolidWorks document from a text definition
' file, then writes the entered values back and prepares the file name or title when the user
' confirms. On load it picks the properties file for the document type and reads it one entry at a
' time. For each entry it creates a row made of a label, a text box, a combo box and a date
' picker, and keeps that row's settings in parallel lists indexed by the row number held in each
' control's Tag. Change and drop-down events use that index to recolour required fields, refresh
' combined fields, refill cascading lists and re-query database lists that depend on other rows.
' Closing with OK validates the rows, writes them through SetVariable, applies the chosen material
' and builds the save name; any other close returns an allocated number through DeleteNumber.
' Option Compare Text makes every string comparison here case-insensitive, including property
' tags, type keywords and "$$END" markers.
Option Compare Text

Imports System.IO
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Text
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Public Class frmProperties
    ''' <summary>
    ''' Material names taken from the last comma field of material list lines. At closing they are
    ''' looked up by the material combo's SelectedIndex, so a name's position must match the
    ''' position of its item in the combo.
    ''' </summary>
    Private myMaterials As New List(Of String)
    ''' <summary>
    ''' Index of the last row in use. It starts at -1 so that the first entry read becomes row 0.
    ''' Every per-row list below holds nControls + 1 entries, and the event handlers loop from 0 to
    ''' nControls.
    ''' </summary>
    Private nControls As Integer
    ''' <summary>
    ''' The controls of row i sit at index i of each list and carry i in their Tag, which handlers
    ''' read back through sender.tag. Label tags are later overwritten with the property name, and
    ''' that name is the key used for GetVariable, SetVariable and cross-row references.
    ''' </summary>
    Private myDate As New List(Of DateTimePicker)
    Private myLabel As New List(Of Label)
    Private myText As New List(Of TextBox)
    Private myCombo As New List(Of ComboBox)
    ''' <summary>
    ''' True when the entry's required flag was Y. Such rows are painted red while empty, and at
    ''' closing their text box blocks the close until it is filled.
    ''' </summary>
    Private myRequired As New List(Of Boolean)
    ''' <summary>
    ''' One keyword per row (TEXT, REAL, INTEGER, COMBINE, LIST, DATABASE, LOOKUP or DATE) that
    ''' decides how the row is filled, read back and written.
    ''' </summary>
    Private myControlType As New List(Of String)
    ''' <summary>
    ''' True for a cascading list level that has a following level. For such a level, myDropDowns
    ''' holds comma-separated groups shaped "value;child;child", which fill the next row's combo
    ''' when that value is chosen.
    ''' </summary>
    Private myIsParent As New List(Of Boolean)
    Private myDropDowns As New List(Of String)
    ''' <summary>
    ''' For DATABASE rows, these four lists hold the OLE DB connection string, the text appended to
    ''' "SELECT * FROM", the field shown in the list and the field whose value is stored.
    ''' </summary>
    Private myDatabases As New List(Of String)
    Private myTables As New List(Of String)
    Private myFieldsToShow As New List(Of String)
    Private myFieldsToPick As New List(Of String)
    ''' <summary>
    ''' Per-row extras: the Format string for REAL rows, the part list for COMBINE rows and the date
    ''' format for DATE rows.
    ''' </summary>
    Private myDecimalPlaces As New List(Of String)
    Private myCombines As New List(Of String)
    Private myDateFormats As New List(Of String)
    Dim isInit As Boolean
    ''' <summary>
    ''' The number that GetNextNumber appended and the full path of its file, kept so that
    ''' DeleteNumber can remove that number again if the dialog is cancelled. Both are cleared on
    ''' load, so a cancel only removes a number allocated during this showing.
    ''' </summary>
    Private myAutoNumber As String = ""
    Private myAutoNumberFile As String = ""

    Private Sub btnBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBrowse.Click
        ' Allows selecting location for file save
        Dim myResult As DialogResult

        ' Display dialog box
        myLocation = tLocation.Text
        ' The browser opens at the location currently typed. On cancel the text box keeps its
        ' value.
        FolderBrowserDialog1.SelectedPath = myLocation
        myResult = FolderBrowserDialog1.ShowDialog()
        If myResult <> Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        myLocation = FolderBrowserDialog1.SelectedPath

        ' Ensure location ends with backslash
        If Strings.Right(myLocation, 1) <> "\" Then myLocation = myLocation & "\"
        tLocation.Text = myLocation
    End Sub

    ''' <summary>
    ''' Reads the definition file entry by entry. Each entry is a header line of one or more
    ''' comma-separated property names, a type line and a required line, followed by lines specific
    ''' to the type. The method then fills every row from the document's stored values and, for new
    ''' documents, allocates a number.
    ''' </summary>
    Private Sub frmProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Read in values and fill in controls here
        Dim i As Integer
        Dim fPos As Boolean, myMaterial As Boolean
        Dim j As Integer, k As Integer, t As Integer
        Dim myDrop As String
        Dim myDefaultValues As New List(Of String)
        Dim myNew As Boolean = False
        Dim myPath As String
        Dim MyLine As String, MyArray() As String, myRequiredArray() As String
        Dim myType As String
        Dim myPrefix As String
        Dim myPropertiesFile As String
        Dim myNumbersFile As String
        Dim s As Integer, myUpper As Integer, myTag As String
        Dim pArray() As String
        Dim myDefault As String, myName As String
        Dim myDropString As String, myParentName As String, myKidName As String

        nControls = -1
        ReadOptionsFile(True)
        myAutoNumber = ""
        myAutoNumberFile = ""

        isInit = True

        ' Hide controls as necessary
        If isVirtual Then
            tLocation.Visible = False
            btnBrowse.Visible = False
            lblLocation.Visible = False
        End If
        chkIgnoreConfigs.Visible = myManageConfigs

        If myNumberExe <> "" Then btnNumber.Visible = True

        ' Choose the properties and numbers files for the document type
        If Part.GetType = swDocumentTypes_e.swDocPART Then
            myPropertiesFile = "Properties.txt"
            myNumbersFile = "Numbers.txt"
            myPrefix = myPartPrefix
        ElseIf Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
            myPropertiesFile = "Properties.txt"
            myNumbersFile = "Numbers.txt"
            If File.Exists(myTextPath & "Properties-Assy.txt") Then myPropertiesFile = "Properties-Assy.txt"
            If File.Exists(myTextPath & "Numbers-Assy.txt") Then myNumbersFile = "Numbers-Assy.txt"
            myPrefix = myAssyPrefix
        Else
            myPropertiesFile = "Properties.txt"
            myNumbersFile = "Numbers.txt"
            If File.Exists(myTextPath & "Properties-Drawing.txt") _
             Then myPropertiesFile = "Properties-Drawing.txt"
            If File.Exists(myTextPath & "Numbers-Drawing.txt") _
             Then myNumbersFile = "Numbers-Drawing.txt"
            myPrefix = myDrawingPrefix
        End If
        ' A saved document keeps its own folder, unless this is a virtual save. Otherwise the
        ' folder last confirmed in this dialog is taken from the registry, with the SolidWorks
        ' working directory as the default.
        If Part.GetPathName <> "" And Not isVirtualSave Then
            ' If part is already saved, default the path to that location
            tLocation.Text = FilePath(Part.GetPathName)
        Else
            ' Otherwise, default to last-used path as stored in registry (or working directory)
            myPath = swApp.GetCurrentWorkingDirectory
            tLocation.Text = GetSetting("Properties", "Settings", "Path", myPath)
        End If

        ' Populate the Number text (or not)
        tNumber.Text = GetVariable("Number")

        ' Offset between control tops
        Dim deltaTop As Integer = Combo1.Top - tNumber.Top

        Dim myInputFile As StreamReader = Nothing
        Try
            ' Without a definition file there is nothing to show, so the form closes before any
            ' rows exist.
            If Not File.Exists(myTextPath & myPropertiesFile) Then
                Me.Close()
                Exit Sub
            End If
            ' Read values from Properties.txt file
            myInputFile = New StreamReader(myTextPath & myPropertiesFile, System.Text.Encoding.Default)
            ' Each pass of this loop consumes one complete entry. The type-specific branches read
            ' their extra lines from the same reader, so an entry with a missing or extra line
            ' shifts every entry after it.
            Do While myInputFile.Peek <> -1
                MyLine = myInputFile.ReadLine
' Blank lines and comment lines are skipped until a header is found. If the file ends on such a
' line the reading stops, so no partial entry is created.
skipLine:
                ' Blank lines and lines starting with ' are ignored
                If MyLine = "" Or Strings.Left(MyLine, 1) = "'" Then
                    If myInputFile.Peek = -1 Then Exit Do
                    MyLine = myInputFile.ReadLine
                    GoTo skipLine
                End If
                MyArray = Split(MyLine, ",")
                myUpper = UBound(MyArray)
                myName = MyArray(0) ' Can be overridden depending on what myType is (LIST uses this)
                ' The type and required lines are read without checks and upper-cased. The
                ' required line is usually Y or N, but for a cascading list it holds one flag per
                ' level, for example "Y,N,Y".
                myType = UCase(myInputFile.ReadLine)
                myDefault = UCase(myInputFile.ReadLine) ' Will be "Y" or "N" - "Y" equals Required Field
                nControls = nControls + 1

                ' Rows after the first get freshly created controls that copy their position and
                ' size from the previous row and are wired to the same handlers as the designer
                ' controls.
                If nControls > 0 Then
                    ' Add new controls as necessary
                    ' Labels
                    myLabel.Add(New Label)
                    myLabel(nControls).Tag = nControls
                    Panel1.Controls.Add(myLabel(nControls))
                    ' Textboxes
                    myText.Add(New TextBox)
                    myText(nControls).Tag = nControls
                    Panel1.Controls.Add(myText(nControls))
                    AddHandler myText(nControls).TextChanged, AddressOf Text1_TextChanged
                    ' Combo Boxes
                    myCombo.Add(New ComboBox)
                    myCombo(nControls).Tag = nControls
                    Panel1.Controls.Add(myCombo(nControls))
                    ' New drop down length
                    If myDropDownLength > 0 Then
                        myCombo(nControls).MaxDropDownItems = myDropDownLength
                    End If
                    AddHandler myCombo(nControls).TextChanged, AddressOf Combo1_SelectedIndexChanged
                    AddHandler myCombo(nControls).SelectedIndexChanged, AddressOf Combo1_SelectedIndexChanged
                    AddHandler myCombo(nControls).DropDown, AddressOf Combo1_DropDown
                    ' Date Pickers
                    myDate.Add(New DateTimePicker)
                    myDate(nControls).Name = "Date" & nControls
                    myDate(nControls).Tag = nControls
                    Panel1.Controls.Add(myDate(nControls))
                    AddHandler myDate(nControls).ValueChanged, AddressOf Date1_Change

                    ' Labels keep a fixed width, while inputs stretch with the form because they
                    ' are anchored to the right.
                    myLabel(nControls).Top = myLabel(nControls - 1).Top + deltaTop
                    myLabel(nControls).Left = myLabel(nControls - 1).Left
                    myLabel(nControls).Height = myLabel(nControls - 1).Height
                    myLabel(nControls).Width = myLabel(nControls - 1).Width
                    myLabel(nControls).TextAlign = myLabel(nControls - 1).TextAlign
                    myLabel(nControls).Anchor = AnchorStyles.Top Or AnchorStyles.Left

                    myText(nControls).Top = myText(nControls - 1).Top + deltaTop
                    myText(nControls).Left = myText(nControls - 1).Left
                    myText(nControls).Height = myText(nControls - 1).Height
                    myText(nControls).Width = myText(nControls - 1).Width
                    myText(nControls).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                    myCombo(nControls).Top = myCombo(nControls - 1).Top + deltaTop
                    myCombo(nControls).Left = myCombo(nControls - 1).Left
                    myCombo(nControls).Height = myCombo(nControls - 1).Height
                    myCombo(nControls).Width = myCombo(nControls - 1).Width
                    myCombo(nControls).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                    myDate(nControls).Top = myDate(nControls - 1).Top + deltaTop
                    myDate(nControls).Left = myDate(nControls - 1).Left
                    myDate(nControls).Height = myDate(nControls - 1).Height
                    myDate(nControls).Width = myDate(nControls - 1).Width
                    myDate(nControls).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                    ' The form grows by one row, and moving it up by half a row keeps its centre
                    ' roughly in place.
                    Me.Height = Me.Height + deltaTop
                    Me.Top -= deltaTop / 2
                    myLabel(nControls).Visible = True
                Else
                    ' Row 0 reuses the designer's Text1, Combo1, Label1 and Date1, whose handlers
                    ' are attached through Handles clauses.
                    myText.Add(Text1)
                    Text1.Tag = "0"
                    myCombo.Add(Combo1)
                    Combo1.Tag = "0"
                    If myDropDownLength > 0 Then
                        myCombo(0).MaxDropDownItems = myDropDownLength
                    End If
                    myLabel.Add(Label1)
                    Label1.Tag = "0"
                    myDate.Add(Date1)
                    Date1.Tag = "0"
                End If
                ' Every parallel list gets an entry for the new row before the type is handled, so
                ' that the index nControls is valid in all of them.
                myRequired.Add(False)
                myControlType.Add(myType)
                myDefaultValues.Add("")
                myIsParent.Add(False)
                myDropDowns.Add("")
                myDatabases.Add("")
                myTables.Add("")
                myFieldsToShow.Add("")
                myFieldsToPick.Add("")
                myDecimalPlaces.Add(0)
                myCombines.Add("")
                myDateFormats.Add("")
                ' When the file defines a Number property, the number box is disabled. myNew then
                ' stops the new-document branch from enabling it again.
                If myName = "Number" Then
                    tNumber.Enabled = False
                    myNew = True
                End If
                If myType = "TEXT" Or myType = "REAL" _
                 Or myType = "INTEGER" Or myType = "COMBINE" Then
                    myText(nControls).Visible = True
                    myCombo(nControls).Visible = False
                    myLabel(nControls).Tag = myName
                    myLabel(nControls).Text = myName & ":"
                    myDate(nControls).Visible = False

                    If myDefault = "Y" Then myRequired(nControls) = True
                    If myDefault = "Y" Then
                        myText(nControls).BackColor = Color.Red
                    Else
                        myText(nControls).BackColor = Color.White
                    End If

                    ' TEXT takes one more line, its maximum length. A non-numeric value throws and
                    ' ends loading through the outer Catch.
                    If myType = "TEXT" Then
                        Dim myLimit As Integer
                        myLimit = myInputFile.ReadLine
                        myText(nControls).MaxLength = myLimit
                        myControlType(nControls) = "TEXT"
                    ElseIf myType = "REAL" Then
                        ' REAL takes one more line, its number format.
                        myType = myInputFile.ReadLine
                        myDecimalPlaces(nControls) = myType
                    ElseIf myType = "INTEGER" Then
                        myControlType(nControls) = "INTEGER"
                    ElseIf myType = "COMBINE" Then
                        ' COMBINE takes one more line, its list of parts. The box is disabled
                        ' because CheckCombinedFields writes its text.
                        myType = myInputFile.ReadLine
                        myCombines(nControls) = myType
                        myText(nControls).Enabled = False
                    End If
                    ' CalcMassProps receives the last line read for this entry (for a REAL entry,
                    ' its number format).
                    If UCase(myName) = "LENGTH" And Part.GetType = swDocumentTypes_e.swDocPART Then
                        CalcMassProps(myType)
                    End If
                ElseIf myType = "LIST" Then
                    ' Find out if this is (also) a material list
                    myMaterial = False
                    For i = 0 To myUpper
                        If UCase(MyArray(i)) = "MATERIAL" Then
                            myMaterial = True
                        End If
                    Next
                    ' Single-level list: every non-blank line up to the $$END marker becomes an
                    ' item. If the file ends first, the last line read is not added and is treated
                    ' as the marker.
                    If myUpper = 0 Then
                        myText(nControls).Visible = False
                        myCombo(nControls).Visible = True
                        myDate(nControls).Visible = False
                        myType = myInputFile.ReadLine
                        Do While myInputFile.Peek <> -1 And Strings.Left(myType, 5) <> "$$END"
                            If myType <> "" Then
                                If myMaterial Then
                                    ' This is a material list so we ignore
                                    ' anything beyond the first comma in
                                    ' the list box and add to our list
                                    ' myMaterials to allow cycling the
                                    ' properties accordingly.
                                    pArray = Split(myType, ",")
                                    myType = pArray(0)
                                    If UBound(pArray) >= 1 Then
                                        myMaterials.Add(pArray(UBound(pArray)))
                                    End If
                                End If
                                myCombo(nControls).Items.Add(myType)
                            End If
                            myType = myInputFile.ReadLine
                        Loop
                        ' A marker such as "$$END,Steel" supplies Steel as the default. The
                        ' default is applied only to new documents that have no stored value.
                        pArray = Split(myType, ",")
                        If UBound(pArray) > 0 Then
                            myDefaultValues(nControls) = pArray(1)
                        End If
                        myCombo(nControls).BackColor = Color.White
                        If myDefault = "Y" Then myCombo(nControls).BackColor = Color.Red
                        myLabel(nControls).Tag = myName
                        myLabel(nControls).Text = myName & ":"
                        myControlType(nControls) = "LIST"
                    Else
                        myText(nControls).Visible = False
                        myCombo(nControls).Visible = True
                        myDate(nControls).Visible = False
                        s = -1
                        Dim myDropArray(0) As String
                        Dim mySubDropArray(0) As String
                        ' Only the first flag applies to the top level. The flags for the later
                        ' levels are applied as their rows are created below.
                        myRequiredArray = Split(myDefault, ",")
                        myDefault = myRequiredArray(0)
                        ' No line is read before this loop, so the first stored entry is the type
                        ' line itself. That is why the item loop below starts at one, and why that
                        ' entry is skipped when pairs are collected because it has no comma.
                        Do While myInputFile.Peek <> -1 And Strings.Left(myType, 5) <> "$$END"
                            If myType <> "" Then
                                s = s + 1
                                ReDim Preserve myDropArray(s)
                                ReDim Preserve mySubDropArray(s)
                                myDropArray(s) = myType
                                pArray = Split(myType, ",")
                                mySubDropArray(s) = pArray(0)
                            End If
                            myType = myInputFile.ReadLine
                        Loop
                        pArray = Split(myType, ",")
                        If UBound(pArray) > 0 Then
                            myDefaultValues(nControls) = pArray(1)
                        End If
                        myDrop = ""
                        ' The top combo receives each distinct first field once. For material
                        ' lists, a material name is recorded only for lines whose first field is
                        ' new.
                        For i = 1 To s
                            fPos = False
                            For j = 0 To myCombo(nControls).Items.Count - 1
                                If myCombo(nControls).Items.Item(j) = mySubDropArray(i) Then
                                    fPos = True
                                End If
                            Next
                            If Not fPos Then
                                myCombo(nControls).Items.Add(mySubDropArray(i))
                                If myMaterial Then
                                    ' This is a material list so we ignore
                                    ' anything beyond the first comma in
                                    ' the list box and add to our list
                                    ' myMaterials to allow cycling the
                                    ' properties accordingly.
                                    pArray = Split(myDropArray(i), ",")
                                    If UBound(pArray) >= 1 Then
                                        myMaterials.Add(pArray(UBound(pArray)))
                                    End If
                                End If
                            End If
                            myDrop = mySubDropArray(i)
                        Next

                        ' Level i occupies row nControls + i. Level 0 uses the row already
                        ' created, and each deeper level gets new controls 32 pixels below the one
                        ' before it.
                        For i = 0 To myUpper
                            If i > 0 Then
                                myLabel.Add(New Label)
                                Panel1.Controls.Add(myLabel.Item(nControls + i))
                                myLabel.Item(nControls + i).Tag = nControls + i
                                myText.Add(New TextBox)
                                Panel1.Controls.Add(myText.Item(nControls + i))
                                myText.Item(nControls + i).Tag = nControls + i
                                AddHandler myText(nControls + i).TextChanged, AddressOf Text1_TextChanged
                                myCombo.Add(New ComboBox)
                                Panel1.Controls.Add(myCombo.Item(nControls + i))
                                myCombo.Item(nControls + i).Tag = nControls + i
                                AddHandler myCombo(nControls + i).TextChanged, AddressOf Combo1_SelectedIndexChanged
                                AddHandler myCombo(nControls + i).SelectedIndexChanged, AddressOf Combo1_SelectedIndexChanged
                                AddHandler myCombo(nControls + i).DropDown, AddressOf Combo1_DropDown
                                ' Date Pickers
                                myDate.Add(New DateTimePicker)
                                Panel1.Controls.Add(myDate(nControls + i))
                                myDate(nControls + i).Tag = nControls + i
                                AddHandler myDate(nControls + i).ValueChanged, AddressOf Date1_Change
                                myRequired.Add(False)
                                myControlType.Add(myType)
                                myDefaultValues.Add("")
                                myIsParent.Add(False)
                                myDropDowns.Add("")
                                myDatabases.Add("")
                                myTables.Add("")
                                myFieldsToShow.Add("")
                                myFieldsToPick.Add("")
                                myDecimalPlaces.Add(0)
                                myCombines.Add("")
                                myDateFormats.Add("")

                                myLabel(nControls + i).Top = myLabel(nControls + i - 1).Top + 32
                                myLabel(nControls + i).Left = myLabel(nControls + i - 1).Left
                                myLabel(nControls + i).Height = myLabel(nControls + i - 1).Height
                                myLabel(nControls + i).Width = myLabel(nControls + i - 1).Width
                                myLabel(nControls + i).TextAlign = myLabel(nControls + i - 1).TextAlign
                                myLabel(nControls + i).Anchor = AnchorStyles.Top Or AnchorStyles.Left

                                myText(nControls + i).Top = myText(nControls + i - 1).Top + 32
                                myText(nControls + i).Left = myText(nControls + i - 1).Left
                                myText(nControls + i).Height = myText(nControls + i - 1).Height
                                myText(nControls + i).Width = myText(nControls + i - 1).Width
                                myText(nControls + i).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                                myCombo(nControls + i).Top = myCombo(nControls + i - 1).Top + 32
                                myCombo(nControls + i).Left = myCombo(nControls + i - 1).Left
                                myCombo(nControls + i).Height = myCombo(nControls + i - 1).Height
                                myCombo(nControls + i).Width = myCombo(nControls + i - 1).Width
                                myCombo(nControls + i).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                                myDate(nControls + i).Top = myDate(nControls + i - 1).Top + 32
                                myDate(nControls + i).Left = myDate(nControls + i - 1).Left
                                myDate(nControls + i).Height = myDate(nControls + i - 1).Height
                                myDate(nControls + i).Width = myDate(nControls + i - 1).Width
                                myDate(nControls + i).Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

                                Me.Height = Me.Height + 32
                                myLabel(nControls + i).Visible = True
                                myText(nControls + i).Visible = False
                                myDate(nControls + i).Visible = False
                                ' Levels beyond the flags given in the required line default to
                                ' not required.
                                myDefault = "N"
                                If i <= UBound(myRequiredArray) Then myDefault = myRequiredArray(i)
                                myCombo(nControls + i).BackColor = Color.White
                                If myDefault = "Y" Then myCombo(nControls + i).BackColor = Color.Red
                                If myDefault = "Y" Then myRequired(nControls + i) = True
                            End If
                            myIsParent(nControls) = True
                            Dim myParents As Integer = -1
                            Dim mykids As Integer = -1
                            Dim myParentsArray(0) As String
                            Dim myKidsArray(0) As String

                            ' Find unique count of parents or kids
                            For j = 0 To s
                                pArray = Split(myDropArray(j), ",")
                                t = UBound(pArray)
                                If t >= i + 1 Then
                                    ' Parents
                                    myParentName = pArray(i) & "," & pArray(i + 1)
                                    myKidName = pArray(i)
                                    fPos = False
                                    For k = 0 To mykids ' Does this kid exist yet?
                                        If myKidsArray(k) = myKidName Then
                                            fPos = True
                                        End If
                                    Next
                                    If Not fPos Then
                                        ' Looks like this kid does not exist yet
                                        ' so add it.
                                        mykids = mykids + 1 ' Add 1 to kid count
                                        ReDim Preserve myKidsArray(mykids)
                                        myKidsArray(mykids) = myKidName
                                    End If
                                    fPos = False
                                    For k = 0 To myParents
                                        If myParentsArray(k) = myParentName Then
                                            fPos = True
                                        End If
                                    Next
                                    If Not fPos Then
                                        ' Looks like this parent does not exist yet
                                        ' so add it.
                                        myParents = myParents + 1 ' Add 1 to parent count
                                        ReDim Preserve myParentsArray(myParents)
                                        myParentsArray(myParents) = myParentName
                                    End If
                                End If
                            Next

                            ' Builds one group per value of field i, listing its distinct
                            ' successors. For the lines "Steel,Plate,Thin" and "Steel,Bar,Round",
                            ' level 0 yields "Steel;Plate;Bar".
                            myDropString = ""
                            For j = 0 To mykids
                                If myDropString <> "" Then myDropString = myDropString & ","
                                myDropString = myDropString & myKidsArray(j)
                                For k = 0 To myParents
                                    ' Add parents for this child
                                    t = InStr(myParentsArray(k), ",")
                                    ' Only a pair whose comma is neither its first nor its last
                                    ' character is used, so both halves are non-empty.
                                    If t > 1 And t < Len(myParentsArray(k)) Then
                                        ' We have a valid format load it
                                        If Strings.Left(myParentsArray(k), t - 1) = myKidsArray(j) Then
                                            ' If match add to lattermost
                                            ' string
                                            myDropString = myDropString & ";" & Mid(myParentsArray(k), t + 1)
                                        End If
                                    End If
                                Next
                            Next
                            myDropDowns(nControls + i) = myDropString
                            myName = MyArray(i)
                            ' The last level has no successor to fill, so it is left as a
                            ' non-parent and its drop string stays empty.
                            If i < myUpper Then
                                myIsParent(nControls + i) = True
                            End If
                            myCombo(nControls + i).Visible = True
                            myLabel(nControls + i).Tag = myName
                            myLabel(nControls + i).Text = myName & ":"
                        Next
                        myDefault = myRequiredArray(0)
                        myCombo(nControls).BackColor = Color.White
                        If myDefault = "Y" Then myCombo(nControls).BackColor = Color.Red
                        If myDefault = "Y" Then myRequired(nControls) = True
                        ' The header consumed myUpper + 1 rows, so the counter jumps past the rows
                        ' of every level.
                        nControls = nControls + myUpper
                    End If
                ElseIf myType = "DATABASE" Then
                    myText(nControls).Visible = False
                    myCombo(nControls).Visible = True
                    myDate(nControls).Visible = False
                    myDatabases(nControls) = myInputFile.ReadLine
                    myTables(nControls) = myInputFile.ReadLine
                    myFieldsToShow(nControls) = myInputFile.ReadLine
                    myFieldsToPick(nControls) = myInputFile.ReadLine
                    If myFieldsToPick(nControls) = "" Then myFieldsToPick(nControls) = myFieldsToShow(nControls)
                    myCombo(nControls).BackColor = Color.White
                    If myDefault = "Y" Then myCombo(nControls).BackColor = Color.Red
                    If myDefault = "Y" Then myRequired(nControls) = True
                    myLabel(nControls).Tag = myName
                    myLabel(nControls).Text = myName & ":"
                    myControlType(nControls) = "DATABASE"
                ElseIf myType = "LOOKUP" Then
                    myText(nControls).Visible = True
                    myCombo(nControls).Visible = False
                    myDate(nControls).Visible = False
                    myControlType(nControls) = "LOOKUP"
                    myLabel(nControls).Tag = myName
                    myLabel(nControls).Text = myName & ":"
                    myText(nControls).BackColor = Color.White
                    If myDefault = "Y" Then myText(nControls).ReadOnly = True
                    If myDefault = "Y" Then myRequired(nControls) = True
                    i = 0
                    Dim myUser As String = ""
                    MyLine = myInputFile.ReadLine
                    Do While myInputFile.Peek <> -1 _
                    And Strings.Left(UCase(MyLine), 5) <> "$$END"
                        pArray = Split(MyLine, ",")
                        If UBound(pArray) >= 1 Then
                            myUser = pArray(0)
                            myType = pArray(1)
                            If UserName() = LCase(myUser) Then
                                myText(nControls).Text = myType
                            End If
                        End If
                        MyLine = myInputFile.ReadLine
                    Loop
                ElseIf myType = "DATE" Then
                    myText(nControls).Visible = True
                    myCombo(nControls).Visible = False

                    myLabel(nControls).Tag = myName
                    myLabel(nControls).Text = myName & ":"
                    myText(nControls).BackColor = Color.White
                    myType = myInputFile.ReadLine
                    ' In .NET format strings "mm" means minutes and "MM" means months, so
                    ' "dd/mm/yyyy" becomes "dd/MM/yyyy".
                    myType = Replace(myType, "mm", "MM") ' Capitalise MM - HH can remain lower case
                    myDateFormats(nControls) = myType
                    If myDefault = "Y" Then
                        myText(nControls).Text = Format(Now, myType)
                    Else
                        myDate(nControls).Visible = True
                    End If
                    myText(nControls).ReadOnly = True
                End If
            Loop
            myInputFile.Close()
            ' A new document gets the next number from the numbers file, with the type prefix in
            ' front, and keeps its location editable. Existing documents show their stored number
            ' read-only.
            If isNew Then
                If Not myNew Then tNumber.Enabled = True
                btnBrowse.Enabled = True
                ' Allocation runs only when the numbers file for the document type exists.
                If File.Exists(myTextPath & myNumbersFile) _
                 Then tNumber.Text = myPrefix & GetNextNumber(myNumbersFile)
            Else
                tNumber.Text = GetVariable("Number")
                tNumber.ReadOnly = True
                If Not isVirtualSave Then btnBrowse.Visible = False
            End If

            ' Fill controls with values already stored for the part/assembly
            For i = 0 To nControls
                myTag = myLabel(i).Tag
                If myControlType(i) = "TEXT" Or _
                myControlType(i) = "REAL" Or _
                myControlType(i) = "INTEGER" Then
                    myText(i).Text = GetVariable(myTag)
                    myText(i).TabIndex = i
                ElseIf myControlType(i) = "LOOKUP" Or _
                 myControlType(i) = "DATE" Then
                    myName = GetVariable(myTag)
                    If myName <> "" Then
                        myText(i).Text = myName
                    End If
                    myText(i).TabIndex = i
                ElseIf myControlType(i) = "DATABASE" Then
                    ' Database items are matched on their stored-value data. A stored value that
                    ' is not found is added as an item whose display text and data are both that
                    ' value, so it survives closing unchanged.
                    t = -1
                    myName = GetVariable(myTag)
                    If myName <> "" Then
                        ' Make sure value is in list before adding
                        For j = 0 To myCombo(i).Items.Count - 1
                            If myCombo(i).Items(j).ItemData = myName Then
                                t = j
                            End If
                        Next
                        If t >= 0 Then
                            ' Value in list: just set as default
                            myCombo(i).SelectedIndex = t
                        Else
                            ' Value not in list so need to add
                            t = myCombo(i).Items.Add(New clsComboItem(myName, myName))
                            myCombo(i).SelectedIndex = t
                        End If
                    End If
                    myCombo(i).TabIndex = i
                Else
                    ' List values are matched on their text. A stored value missing from the list
                    ' is added so that it is kept. Only new documents without a stored value
                    ' receive the $$END default.
                    t = -1
                    myName = GetVariable(myTag)
                    If myName <> "" Then
                        ' Make sure value is in list before adding
                        For j = 0 To myCombo(i).Items.Count - 1
                            If myCombo(i).Items(j) = myName Then
                                t = j
                            End If
                        Next
                        If t >= 0 Then
                            ' Value in list: just set as default
                            myCombo(i).SelectedIndex = t
                        Else
                            ' Value not in list so need to add
                            t = myCombo(i).Items.Add(myName)
                            myCombo(i).SelectedIndex = t
                        End If
                    Else
                        If isNew Then
                            If myDefaultValues(i) <> "" Then
                                myCombo(i).Text = myDefaultValues(i)
                            End If
                        End If
                    End If
                    myCombo(i).TabIndex = i
                End If
            Next
        Catch myError As Exception
            ' Any read or parse error closes the reader and reports the problem. The rows built so
            ' far stay on the form.
            If myInputFile IsNot Nothing Then myInputFile.Close()
            MsgBox("Error reading Properties text file. Please examine it and try again - " _
            & myError.Message)
        End Try
    End Sub

    Private Sub frmProperties_FormClosed(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosedEventArgs) _
    Handles MyBase.FormClosed
        ' Clear saved documents as they won't unload properly when they're open
        For i As Integer = 1 To Me.myText.Count - 1
            RemoveHandler Me.myText(i).TextChanged, AddressOf Text1_TextChanged
            RemoveHandler Me.myCombo(i).TextChanged, AddressOf Combo1_SelectedIndexChanged
            RemoveHandler Me.myCombo(i).SelectedIndexChanged, AddressOf Combo1_SelectedIndexChanged
            RemoveHandler Me.myCombo(i).DropDown, AddressOf Combo1_DropDown
            RemoveHandler Me.myDate(i).ValueChanged, AddressOf Date1_Change
        Next
    End Sub

    ''' <summary>
    ''' On OK this validates, writes every row back and sets the save name or title. Setting
    ''' e.Cancel keeps the dialog open for correction.
    ''' </summary>
    Private Sub frmProperties_FormClosing(ByVal sender As Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
    Handles MyBase.FormClosing
        Dim myValue As String = ""
        Dim myDescription As String = ""
        Dim myExtension As String = ""
        Dim myDefault As String
        Dim myTag As String, i As Integer
        Dim myString As String
        Dim newNumber As Double
        Dim singleNumber As Double
        Dim result As DialogResult
        ' The window geometry is saved whatever the result, and frmProperties_Shown restores it
        ' the next time the dialog opens.
        SaveSetting("Properties", "Settings", "WindowLeft", Me.Left)
        SaveSetting("Properties", "Settings", "WindowTop", Me.Top)
        SaveSetting("Properties", "Settings", "WindowHeight", Me.Height)
        SaveSetting("Properties", "Settings", "WindowWidth", Me.Width)

        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
            ' Cancel button clicked
            DeleteNumber()
            Return
        End If

        ' The material stored before this dialog writes anything. The part's material is changed
        ' only when the choice differs from it.
        Dim myMaterial As String = GetVariable("Material")

        If tNumber.Text = "" And isNew Then
            MsgBox("Number cannot be blank.")
            tNumber.Focus()
            e.Cancel = True
            Return
        End If
        ' Only visible, editable text boxes are checked and re-cased. The first required blank
        ' stops the close and takes the focus.
        For i = 0 To nControls
            myTag = myLabel(i).Tag
            If myText(i).Visible And Not myText(i).ReadOnly Then
                If Not CheckValues(i) Then
                    ' Must enter value if boxes set as required
                    MsgBox(myTag & " cannot be blank.")
                    myText(i).Focus()
                    e.Cancel = True
                    Return
                End If
                ' Set to selected case
                If myCase = 0 Then
                    myText(i).Text = UCase(myText(i).Text)
                ElseIf myCase = 1 Then
                    myText(i).Text = LCase(myText(i).Text)
                ElseIf myCase = 2 Then
                    Dim myCulture As New CultureInfo("en")
                    myText(i).Text = myCulture.TextInfo.ToTitleCase(LCase(myText(i).Text))
                End If
            End If
            ' The description is kept for file names that include it.
            If myTag = "Description" Then
                myDescription = myText(i).Text
            End If
        Next
        For i = 0 To nControls
            myTag = myLabel(i).Tag
            If myText(i).Visible Then

                If myControlType(i) = "TEXT" Or myControlType(i) = "COMBINE" Then
                    myValue = myText(i).Text
                ElseIf myControlType(i) = "REAL" Then
                    ' REAL: Val reads the leading number, then the row's format applies. "12.5"
                    ' with "0.000" gives "12.500", and "12abc" gives 12 with the same formatting.
                    newNumber = Val(myText(i).Text)
                    myValue = Format(newNumber, myDecimalPlaces(i))
                ElseIf myControlType(i) = "INTEGER" Then
                    ' A fractional entry is rounded to a whole number.
                    singleNumber = Val(myText(i).Text) ' Ensure numeric contents
                    myValue = Format(singleNumber, "0")
                ElseIf myControlType(i) = "LOOKUP" Then
                    myValue = myText(i).Text
                ElseIf myControlType(i) = "DATE" Then
                    myValue = myText(i).Text
                End If
                SetVariable(myTag, myValue, False)
            ElseIf myCombo(i).Visible Then
                If myControlType(i) = "DATABASE" Then
                    If myCombo(i).SelectedIndex > -1 Then
                        ' For a chosen database item the stored-value field is written rather than
                        ' the displayed text. Text typed without a selection is written as it is.
                        SetVariable(myTag, myCombo(i).Items(myCombo(i).SelectedIndex).ItemData, False)
                    Else
                        SetVariable(myTag, myCombo(i).Text, False)
                    End If
                Else
                    SetVariable(myTag, myCombo(i).Text, False)
                    If UCase(myTag) = "MATERIAL" Then
                        If myCombo(i).SelectedIndex >= 0 _
                        And myCombo(i).SelectedIndex <= myMaterials.Count - 1 _
                        Then
                            myDefault = myMaterials(myCombo(i).SelectedIndex)
                            ' The material is applied only to parts, only when the chosen item has
                            ' a recorded material name, and only when the choice differs from the
                            ' material stored before.
                            If Not myDefault = "" And Not myCombo(i).Text = myMaterial And Part.GetType = swDocumentTypes_e.swDocPART _
                            Then
                                myPart = Part
                                myPart.SetMaterialPropertyName2("", myMaterialLib, myDefault)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' New documents and virtual saves record the number and build a name from it, with "_" and
        ' the description added when myFileNameIncDesc is set.
        If isNew Or isVirtualSave Then
            SetVariable("Number", tNumber.Text, False)
            myString = tNumber.Text
            If myFileNameIncDesc Then myString = myString & "_" & myDescription
            If Not isVirtual And Not isVirtualSave Then
                If Part.GetType = swDocumentTypes_e.swDocPART Then myExtension = ".SLDPRT"
                If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then myExtension = ".SLDASM"
                If Part.GetType = swDocumentTypes_e.swDocDRAWING Then myExtension = ".SLDDRW"
                ' Create path to save file based on selected location and file number
                myString = tLocation.Text & myString & myExtension

                ' Save path to swApp so it doesn't lose it on saveas
                swApp.SetCurrentWorkingDirectory(tLocation.Text)

                ' Save path to registry so that new instances default to this path
                SaveSetting("Properties", "Settings", "Path", tLocation.Text)

                ' With the prompt option off, the name is set directly. An existing file triggers
                ' a warning whose default answer is No, and No keeps the dialog open so the number
                ' or location can be changed.
                If Not myPromptForFilename Then
                    ' Save current part as new filename
                    If File.Exists(myString) Then
                        result = MessageBox.Show("Warning! File " & myString & " already exists." & _
                        " Do you want to overwrite it?", "Overwrite File?", MessageBoxButtons.YesNo, _
                        MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                        If result = Windows.Forms.DialogResult.No Then
                            'Cancel was selected.
                            e.Cancel = True
                            Return
                        End If
                    End If
                    Part.SetSaveAsFileName(myString)
                End If
            Else
                ' A virtual save hands the full path back through myVirtualFileName. Other virtual
                ' documents only get their title set, and the name goes back through
                ' myVirtualNumber.
                If isVirtualSave Then ' Virtual save of configured part
                    If Part.GetType = swDocumentTypes_e.swDocPART Then myExtension = ".SLDPRT"
                    If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then myExtension = ".SLDASM"
                    If Part.GetType = swDocumentTypes_e.swDocDRAWING Then myExtension = ".SLDDRW"
                    ' Create path to save file based on selected location and file number
                    myString = tLocation.Text & myString & myExtension

                    ' Save path to swApp so it doesn't lose it on saveas
                    swApp.SetCurrentWorkingDirectory(tLocation.Text)

                    ' Save path to registry so that new instances default to this path
                    SaveSetting("Properties", "Settings", "Path", tLocation.Text)

                    myVirtualFileName = myString ' This will be read by the calling sub.
                Else
                    Part.SetTitle2(myString)
                    myVirtualNumber = myString ' This will be read by the calling sub.
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The row index comes from the sending text box's Tag. Any text change can feed a COMBINE row,
    ''' so all combined fields are rebuilt.
    ''' </summary>
    Private Sub Text1_TextChanged(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles Text1.TextChanged
        Dim myIndex As Integer = sender.tag
        CheckValues(myIndex)

        CheckCombinedFields()
    End Sub

    ''' <summary>
    ''' Only required rows are coloured and can fail. Optional rows always pass, whatever their
    ''' text.
    ''' </summary>
    Private Function CheckValues(ByRef i As Integer) As Boolean
        CheckValues = True
        If myRequired(i) Then
            If myText(i).Text = "" Then
                myText(i).BackColor = Color.Red
                CheckValues = False
            Else
                myText(i).BackColor = Color.White
            End If
        End If
    End Function

    ''' <summary>
    ''' Appends the next number to the numbers file and returns it. The highest Val found in any
    ''' line plus one is padded to the width of the last line: a last line of "00042" with 42 as the
    ''' highest gives "00043".
    ''' </summary>
    Private Function GetNextNumber(ByVal myFile As String) As String
        Dim myLine As String = ""
        Dim myCount As Integer = 0

        Dim myInputFile As New StreamReader(myTextPath & myFile, True)
        Do While myInputFile.Peek <> -1
            myLine = myInputFile.ReadLine
            If Val(myLine) > myCount Then
                myCount = Val(myLine)
            End If
        Loop
        myInputFile.Close()

        myCount = myCount + 1
        myLine = Format(myCount, New String("0"c, Len(myLine)))
        ' The file is opened in append mode, so the new number is added as the last line, which
        ' also sets the padding width for the next call.
        Dim myOutputFile As New StreamWriter(myTextPath & myFile, True)
        myOutputFile.WriteLine(myLine)

        ' Record last number generated in case user cancels
        myAutoNumber = myLine
        myAutoNumberFile = myTextPath & myFile


        myOutputFile.Close()

        Return myLine
    End Function


    ''' <summary>
    ''' Rewrites the numbers file without the number allocated by this dialog. Every line equal to
    ''' that number is dropped, not only the last one.
    ''' </summary>
    Private Sub DeleteNumber()
        Dim myTempFile As String, tString As String
        Dim myInputFile As StreamReader, myOutputFile As StreamWriter

        If myAutoNumber <> "" And File.Exists(myAutoNumberFile) Then
            ' Have to delete the number previously allocated
            Try
                ' Set up the names of the temporary file to store number list
                myTempFile = Replace(myAutoNumberFile, ".txt", "-temp.txt")

                ' Make sure temporary file doesn't exist
                If File.Exists(myTempFile) Then
                    Try
                        File.Delete(myTempFile)
                    Catch e As Exception
                        MsgBox(e.ToString)
                        Exit Sub
                    End Try
                End If
            Catch e As Exception
                MsgBox(e.ToString)
                Exit Sub
            End Try

            ' Now transfer the information to the temporary file into the numbers
            ' file minus the most recently allocated entry.
            Try
                myInputFile = New StreamReader(myAutoNumberFile, True)
                myOutputFile = New StreamWriter(myTempFile, False)
                Do While myInputFile.Peek <> -1
                    tString = myInputFile.ReadLine
                    If tString <> myAutoNumber Then
                        myOutputFile.WriteLine(tString)
                    End If
                Loop
                myInputFile.Close()
                myOutputFile.Close()
                Try
                    ' The original is replaced only after both files are closed. A failure here
                    ' leaves the numbers in the temporary file.
                    File.Delete(myAutoNumberFile)
                    File.Move(myTempFile, myAutoNumberFile)
                Catch e As Exception
                    MsgBox(e.ToString)
                End Try
            Catch e As Exception
                MsgBox(e.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Focuses the number box when it is editable, otherwise the first row. It refreshes the
    ''' combined fields and restores the saved window geometry.
    ''' </summary>
    Private Sub frmProperties_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Set focus to either the number field or the first property
        If Not tNumber.ReadOnly Then
            tNumber.Focus()
        Else
            If myText(0).Visible Then
                myText(0).Focus()
                myText(0).SelectionStart = 0
                myText(0).SelectionLength = Len(myText(0).Text)
            Else
                If myCombo(0).Visible Then
                    myCombo(0).Focus()
                End If
            End If
        End If

        ' Combined fields are rebuilt once so that they reflect the values pre-filled during load.
        CheckCombinedFields()

        ' Check screen location
        If Me.Top < 0 Then Me.Top = 0
        ' The registry values saved at closing are clamped to a minimum of zero, or 100 for the
        ' height, with the current geometry as the default.
        Me.Left = Math.Max(0, CInt(GetSetting("Properties", "Settings", "WindowLeft", Me.Left)))
        Me.Top = Math.Max(0, CInt(GetSetting("Properties", "Settings", "WindowTop", Me.Top)))
        Me.Height = Math.Max(100, CInt(GetSetting("Properties", "Settings", "WindowHeight", Me.Height)))
        Me.Width = Math.Max(0, CInt(GetSetting("Properties", "Settings", "WindowWidth", Me.Width)))
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Re-queries a database row each time its list opens, or when another row's change calls it.
    ''' Rows without a connection string leave at once, so list combos keep their items.
    ''' </summary>
    Private Sub Combo1_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Combo1.DropDown
        Dim j As Integer, i As Integer, k As Integer
        Dim myTable As String
        Dim myConn As OleDbConnection, mySt As String
        Dim myCommand As OleDbCommand
        Dim myDataReader As OleDbDataReader

        i = 0
        j = sender.tag
        If myDatabases(j) = "" Then
            ' Database file not found
            Exit Sub
        End If

        ' Items are cleared before every query, so the list always reflects the current table and
        ' parameter.
        myCombo(j).Items.Clear()
        myConn = New OleDbConnection
        myConn.ConnectionString = myDatabases(j)
        Try
            myConn.Open()
        Catch ex As Exception
            MsgBox("Error reading database " & myDatabases(j))
            Return
        End Try
        Try
            myCommand = New OleDbCommand
            myCommand.Connection = myConn
            myTable = myTables(j)
            ' A table clause ending in "$$Name" depends on another row. "Parts WHERE Material =
            ' $$Material" becomes "Parts WHERE Material = ?" with the Material row's text bound as
            ' the parameter.
            i = InStr(myTable, "$$")
            If i > 0 Then
                ' If there are current selections in any of the combos we
                ' need to add them into the drop-down statement
                mySt = Mid(myTable, i + 2)
                ' Everything after "$$" must exactly match a row's property name, so the reference
                ' has to end the clause.
                For k = 0 To nControls
                    If myLabel(k).Tag = mySt Then
                        myTable = Strings.Left(myTable, i - 1) & "?"
                        myCommand.Parameters.AddWithValue("@value", myCombo(k).Text)
                        GoTo runQuery
                    End If
                Next

                ' Work out if the current combo has multiple selections
                ' (for now just assume where statement comes last and 
                ' remove it)
                k = InStr(myTable, "WHERE")
                myTable = Strings.Left(myTable, k - 1)
            End If
runQuery:
            myCommand.CommandText = "SELECT * FROM " & myTable
            myDataReader = myCommand.ExecuteReader
            Do While myDataReader.Read
                ' For each record populate combo list with one field
                ' name
                myCombo(j).Items.Add(New clsComboItem( _
                 myDataReader(myFieldsToShow(j)), myDataReader(myFieldsToPick(j))))
            Loop
            myDataReader.Close()
            ' A dependent list that returns rows selects its first entry. That change in turn
            ' refreshes any rows depending on this one.
            If i > 0 And myCombo(j).Items.Count > 0 Then
                myCombo(j).SelectedIndex = 0
            End If
        Catch ex As Exception
            MsgBox("Error reading database to populate list for " & myLabel(j).Text & vbCrLf & ex.ToString)
        End Try
        myConn.Close()
    End Sub


    ''' <summary>
    ''' Handles both typing and selection in any combo. It updates the required colour, mirrors a
    ''' Number row into the number box, rebuilds combined fields, and then refreshes dependent
    ''' database rows and the next cascading level.
    ''' </summary>
    Private Sub Combo1_SelectedIndexChanged(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles Combo1.TextChanged, Combo1.SelectedIndexChanged
        Dim i As Integer, j As Integer, myArray() As String
        Dim myDrop As String
        Dim selArray() As String
        Dim myIndex As Integer

        ' See if required text box is empty and mark accordingly
        myIndex = sender.tag
        If myRequired(myIndex) Then
            If myCombo(myIndex).Text = "" Then
                myCombo(myIndex).BackColor = Color.Red
            Else
                myCombo(myIndex).BackColor = Color.White
            End If
        End If

        If myLabel(myIndex).Tag = "Number" Then
            tNumber.Text = myCombo(myIndex).Text
        End If

        ' Before proceeding with the following code, check for
        ' any combined fields referencing this text box (using
        ' the same code normally used for textboxes but for
        ' combo boxes
        CheckCombinedFields()

        ' Now find dependencies of this text box
        If myControlType(myIndex) = "DATABASE" Then
            For i = 0 To nControls
                If i > myIndex And _
                 myControlType(i) = "DATABASE" _
                 And InStr(myTables(i), _
                 "$$" & myLabel(myIndex).Tag) > 0 Then
                    Combo1_DropDown(myCombo(i), eventArgs)
                End If
            Next
        End If

        ' Then check for any dropdown control dependencies
        Dim myCurrentValue As String = myCombo(myIndex).Text
        ' An empty value, a non-parent row or an empty drop string leaves the next level
        ' untouched.
        If myCurrentValue = "" Then Exit Sub
        If Not myIsParent(myIndex) Then Exit Sub
        myDrop = myDropDowns(myIndex)
        If myDrop = "" Then Exit Sub
        myArray = Split(myDrop, ",")

        ' First clear next combo
        myCombo(myIndex + 1).Items.Clear()

        ' The group whose first part equals the current value supplies the items of the next
        ' level. For "Steel;Plate;Bar", choosing Steel lists Plate and Bar.
        For i = 0 To UBound(myArray)
            selArray = Split(myArray(i), ";")
            If selArray(0) = myCurrentValue Then
                For j = 1 To UBound(selArray)
                    myCombo(myIndex + 1).Items.Add(selArray(j))
                Next
            End If
        Next

        ' If the next combobox has entries and is mandatory,
        ' set its index to 0
        If (myIndex < myCombo.Count - 1) AndAlso _
        ((myCombo(myIndex + 1).Items.Count > 0 AndAlso _
        myCombo(myIndex + 1).Items.Item(0) <> "") And myRequired(myIndex + 1)) Then
            myCombo(myIndex + 1).SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds each COMBINE row by concatenating its parts with no separator. Parts in double
    ''' quotes are literal, and other parts name rows: Material,"-",Finish gives "Steel-Zinc".
    ''' </summary>
    Private Sub CheckCombinedFields()
        Dim i As Integer, j As Integer, k As Integer, myValue() As String
        Dim myString As String, pArray() As String
        Dim myFullString As String

        For i = 0 To nControls
            If myControlType(i) = "COMBINE" Then
                pArray = Split(myCombines(i), ",")
                ReDim myValue(UBound(pArray))
                For j = 0 To UBound(pArray)
                    If Strings.Left(pArray(j), 1) = """" Then
                        pArray(j) = Replace(pArray(j), """", "")
                    Else
                        ' A named row supplies its visible text box, or else its combo. For
                        ' database rows the data of the selected item is used. A name with no
                        ' matching row is kept literally.
                        For k = 0 To nControls
                            myString = myLabel(k).Tag
                            If myString = pArray(j) Then
                                If myText(k).Visible Then
                                    pArray(j) = myText(k).Text
                                    Exit For
                                ElseIf myCombo(k).Visible Then
                                    pArray(j) = myCombo(k).Text
                                    If myControlType(k) = "DATABASE" Then
                                        If myCombo(k).SelectedIndex > -1 Then
                                            pArray(j) = myCombo(k).Items(myCombo(k).SelectedIndex).ItemData
                                        End If
                                    End If
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Next
                myFullString = ""
                For j = 0 To UBound(pArray)
                    myFullString = myFullString & pArray(j)
                Next
                myText(i).Text = myFullString
            End If
        Next
    End Sub

    Private Sub Date1_Change(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs) Handles Date1.ValueChanged
        ' Writes the picked date into the row's read-only text box in that row's format, and that
        ' text is what is saved at closing.
        Dim myIndex As Integer = sender.tag
        myText(myIndex).Text = Format(myDate(myIndex).Value, myDateFormats(myIndex))
    End Sub

    Private Sub chkIgnoreConfigs_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkIgnoreConfigs.CheckedChanged
        ' Passes the checkbox state to the shared flag, which the dialog itself only shows when
        ' myManageConfigs is set.
        myIgnoreConfigs = chkIgnoreConfigs.Checked
    End Sub

    Private Sub Combo1_TextChanged(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)
        ' See if required text box is empty and mark accordingly
        Dim myIndex As Integer = sender.tag
        If myRequired(myIndex) Then
            If myCombo(myIndex).Text = "" Then
                myCombo(myIndex).BackColor = Color.Red
            Else
                myCombo(myIndex).BackColor = Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the external number generator and reads its "Name,value" lines back into the dialog.
    ''' </summary>
    Private Sub btnNumber_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNumber.Click
        ' Run number allocation program and extract number
        If Not File.Exists(myNumberExe) Then
            MsgBox("Cannot find part number generator program: " & myNumberExe)
            Exit Sub
        End If

        Dim tString As String, tStrOut As String, myArray() As String
        Dim myOutFile As String
        Dim i As Integer

        ' Handle case when allocated number doesn't get automaically selected
        myOutFile = System.IO.Path.GetDirectoryName(myNumberExe) & "\Output.txt"
        If File.Exists(myOutFile) Then
            Try
                File.Delete(myOutFile)
            Catch e1 As Exception
                MsgBox("Couldn't remove previous drawing information from " & myOutFile & vbCrLf & e1.ToString)
                Exit Sub
            End Try

        End If

        ' Now run number generator 
        Try
            ' The generator runs with the focus and blocks until it exits, because a timeout of -1
            ' waits without limit.
            Shell("""" & myNumberExe & """", AppWinStyle.NormalFocus, True, -1)
        Catch e2 As Exception
            MsgBox("Error in generating part number: " & e2.Message)
            Exit Sub
        End Try

        ' Examine output file to see if new number has been generated
        If File.Exists(myOutFile) Then
            Dim myInputFile As New StreamReader(myOutFile)
            Do While Not myInputFile.EndOfStream
                tStrOut = myInputFile.ReadLine
                myArray = Split(tStrOut, ",")
                ' If output is in form of "Variable,value" this is used to default variable values
                If UBound(myArray) = 1 Then
                    If myArray(0) = "Number" Then
                        tNumber.Text = myArray(1)
                    End If
                    If myArray(0) = "Location" Then
                        ' The number is appended to Location to form the save path.
                        tLocation.Text = myArray(1)
                        If Strings.Right(tLocation.Text, 1) <> "\" Then tLocation.Text &= "\"
                    End If
                    ' A name matching a row fills its editable text box or its combo. Read-only
                    ' text rows keep their value.
                    For i = 0 To nControls
                        tString = myLabel(i).Tag
                        If tString = myArray(0) Then
                            If myText(i).Visible And Not myText(i).ReadOnly Then
                                myText(i).Text = myArray(1)
                            ElseIf myCombo(i).Visible Then
                                myCombo(i).Text = myArray(1)
                            End If
                        End If
                    Next
                End If
            Loop
            myInputFile.Close()
        End If
    End Sub
End Class
