' Edits a SolidWorks document's custom properties through rows built from a list of property
' definitions, and for a new document also assigns a number and a save name. Populate must run
' before the form is shown: it keeps only the definitions for this document type, clones the
' designer's first row once per property, fills the lists and then loads the stored values.
' Closing with OK checks mandatory rows, writes every row back through the same custom property
' manager and sets the file name or title; any other close only gives back a reserved number.
' myProperties(i), myLabel(i), myText(i), myCombo(i) and myDate(i) describe the same row, and each
' control's Tag holds that index i. Option Compare Text makes the string comparisons below
' case-insensitive, so "length" matches "Length" and a stored "steel" finds a list item "Steel".
Option Compare Text

Imports System.ComponentModel
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports System.IO
Imports System.Data.OleDb



Public Class frmProperties
    Dim myMaterials As New List(Of String)
    ''' <summary>
    ''' The four control lists run in parallel with myProperties. Row 0 holds the designer controls,
    ''' and later rows hold clones made in Populate.
    ''' </summary>
    Dim myDate As New List(Of DateTimePicker)
    Dim myLabel As New List(Of Label)
    Dim myText As New List(Of TextBox)
    Dim myCombo As New List(Of ComboBox)
    Dim isInit As Boolean
    ''' <summary>
    ''' The number GetNextNumber appended to a number file, and that file's path. DeleteNumber uses
    ''' them to take the number back out when the form is cancelled.
    ''' </summary>
    Dim myAutoNumber As String = ""
    Dim myAutoNumberFile As String = ""
    ''' <summary>
    ''' Configuration name saved by Populate, so that FormClosing opens the custom property manager
    ''' for the same configuration.
    ''' </summary>
    Dim myConfig As String

    ''' <summary>
    ''' Name/value pairs from the generator's reply that match no row. FormClosing writes them as
    ''' custom properties after the rows.
    ''' </summary>
    Dim myExtraProps As New List(Of clsComboItem)
    Dim isNew As Boolean
    Dim isVirtual As Boolean
    Dim isVirtualSave As Boolean

    ''' <summary>
    ''' Definitions kept for the current document type, in the same order as the rows. An empty list
    ''' means nothing is written on close.
    ''' </summary>
    Dim myProperties As New List(Of clsProperty)

    ''' <summary>
    ''' Starts the folder dialog at the typed folder and writes the chosen one back to tLocation and
    ''' to the shared myLocation.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim ret As DialogResult

        myLocation = tLocation.Text

        FolderBrowserDialog1.SelectedPath = myLocation
        ret = FolderBrowserDialog1.ShowDialog()

        If ret = DialogResult.OK Then
            myLocation = FolderBrowserDialog1.SelectedPath
            ' The trailing backslash lets FormClosing join folder, number and extension without a
            ' separator.
            If Strings.Right(myLocation, 1) <> "\" Then myLocation = myLocation & "\"
            tLocation.Text = myLocation
        End If
    End Sub

    ''' <summary>
    ''' Must run before the form is shown, because every other handler indexes the lists it builds.
    ''' The flags decide what the number and location fields allow: isNew makes the number editable,
    ''' isVirtual hides the location, and isVirtualSave keeps browsing available for a document that
    ''' is not new.
    ''' </summary>
    Public Sub Populate(ByVal aConfig As String, ByVal inIsNew As Boolean, ByVal inIsVirtual As Boolean, ByVal inIsVirtualSave As Boolean)

        Dim myCustPropMgr As SolidWorks.Interop.sldworks.CustomPropertyManager
        Dim i As Integer
        Dim myVar As String
        Dim docType As Integer
        Dim myNumFilename As String = ""
        Dim myNumPrefix As String = ""

        myConfig = aConfig
        isNew = inIsNew
        isVirtual = inIsVirtual
        isVirtualSave = inIsVirtualSave


        ' The document type picks the property set, the definitions and the numbering file.
        ' Drawings have no configurations, so they use the document-level set named by an empty
        ' string, and parts and assemblies use the configuration passed in.
        docType = Part.GetType

        'Create the custom property manager for this document
        If docType = swDocumentTypes_e.swDocDRAWING Then
            myCustPropMgr = Part.Extension.CustomPropertyManager("")
        Else
            myCustPropMgr = Part.Extension.CustomPropertyManager(myConfig)
        End If


        ' DocumentType 0 goes to every document, 1 to parts and assemblies, 2 to parts only, 3 to
        ' assemblies only and 4 to drawings only. For example, a definition with 3 is kept for an
        ' assembly and skipped for a part or a drawing.
        For i = 0 To myPropertyDefs.Properties.Count - 1
            If docType = swDocumentTypes_e.swDocPART Then
                If myPropertyDefs.Properties(i).DocumentType = 0 Or myPropertyDefs.Properties(i).DocumentType = 1 Or myPropertyDefs.Properties(i).DocumentType = 2 Then
                    myProperties.Add(myPropertyDefs.Properties(i))
                End If
            ElseIf docType = swDocumentTypes_e.swDocASSEMBLY Then
                If myPropertyDefs.Properties(i).DocumentType = 0 Or myPropertyDefs.Properties(i).DocumentType = 1 Or myPropertyDefs.Properties(i).DocumentType = 3 Then
                    myProperties.Add(myPropertyDefs.Properties(i))
                End If
            ElseIf docType = swDocumentTypes_e.swDocDRAWING Then
                If myPropertyDefs.Properties(i).DocumentType = 0 Or myPropertyDefs.Properties(i).DocumentType = 4 Then
                    myProperties.Add(myPropertyDefs.Properties(i))
                End If
            End If
        Next

        ' Cleared so that a cancel gives back only a number reserved during this Populate.
        myAutoNumber = ""
        myAutoNumberFile = ""

        isInit = True

        ' A virtual document has no file to place, so its location controls are hidden.
        If isVirtual Then
            tLocation.Visible = False
            btnBrowse.Visible = False
            lblLocation.Visible = False
        End If


        ' Use Numbering On-The-Fly or check whether numbering file exists
        If myPropertyOptions.UseNumbering Then
            ' An external generator takes precedence over a number file. With a generator set,
            ' myNumFilename stays empty, and File.Exists on it later returns False, so the file
            ' branch is never taken.
            If myPropertyOptions.NumberExe <> "" Then
                btnNumber.Visible = True
            Else
                ' Parts use the main number file with the part prefix. Assemblies and drawings
                ' switch to their own file only when that file exists, and otherwise share the
                ' main file but keep their own prefix.
                If myPropertyOptions.NumberTxt <> "" Then
                    If Part.GetType = swDocumentTypes_e.swDocPART Then
                        myNumFilename = myPropertyOptions.NumberTxt
                        myNumPrefix = myPropertyOptions.PartPrefix
                    ElseIf Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                        myNumFilename = myPropertyOptions.NumberTxt
                        ' use different number range for assemblies, if specified
                        If myPropertyOptions.AssyNumberTxt <> "" AndAlso IO.File.Exists(myPropertyOptions.AssyNumberTxt) Then
                            myNumFilename = myPropertyOptions.AssyNumberTxt
                        End If
                        myNumPrefix = myPropertyOptions.AssyPrefix
                    Else
                        myNumFilename = myPropertyOptions.NumberTxt
                        ' use different number range for drawings, if specified
                        If myPropertyOptions.DrawNumberTxt <> "" AndAlso IO.File.Exists(myPropertyOptions.DrawNumberTxt) Then
                            myNumFilename = myPropertyOptions.DrawNumberTxt
                        End If
                        myNumPrefix = myPropertyOptions.DrawingPrefix
                    End If
                    ' Hides the number button when the chosen number file does not exist.
                    If Not IO.File.Exists(myNumFilename) Then
                        btnNumber.Visible = False
                    End If
                End If
            End If
        End If


        ' A saved document keeps its own folder. A new document, or a virtual save, starts from
        ' the last folder stored in the settings, which falls back to the SolidWorks working
        ' directory.
        If Part.GetPathName <> "" And isVirtualSave = False Then
            tLocation.Text = System.IO.Path.GetDirectoryName(Part.GetPathName)
        Else
            myVar = swApp.GetCurrentWorkingDirectory()
            tLocation.Text = GetSetting("DraleFen", "PropertySettings", "Path", myVar)
        End If
        ' Shows the stored Number. For a new document with numbering, this is replaced further
        ' down.
        tNumber.Text = GetVariable(myCustPropMgr, "Number")

        ' Row pitch taken from the designer spacing between tNumber and Combo1. Each cloned row
        ' sits this far below the one before it.
        Dim iMove As Integer = Combo1.Top - tNumber.Top

        Try
            For i = 0 To myProperties.Count - 1

                ' Row 0 reuses the designer controls, which already have their handlers through
                ' Handles. Later rows get new controls whose Tag is their index, so the shared
                ' handlers can find their row from sender.
                If i > 0 Then ' This is not the first property - clone the first row
                    myLabel.Add(New Label())
                    myLabel(i).Tag = i
                    Panel1.Controls.Add(myLabel(i))

                    myText.Add(New TextBox)
                    myText(i).Tag = i
                    Panel1.Controls.Add(myText(i))
                    ' Every text box shares Text1's handler, which repaints a mandatory field as
                    ' it is typed into.
                    AddHandler myText(i).TextChanged, AddressOf Text1_TextChanged

                    myCombo.Add(New ComboBox)
                    myCombo(i).Tag = i
                    Panel1.Controls.Add(myCombo(i))
                    If myPropertyOptions.DropDownLength > 0 Then
                        myCombo(i).MaxDropDownItems = myPropertyOptions.DropDownLength
                    End If
                    ' Typing and picking both go to one handler, which repaints the box and
                    ' refilters the dependent lists further down.
                    AddHandler myCombo(i).TextChanged, AddressOf Combo1_SelectedIndexChanged
                    AddHandler myCombo(i).SelectedIndexChanged, AddressOf Combo1_SelectedIndexChanged


                    myDate.Add(New DateTimePicker())

                    myDate(i).Name = "Date" & i
                    myDate(i).Tag = i
                    Panel1.Controls.Add(myDate(i))
                    AddHandler myDate(i).ValueChanged, AddressOf Date1_Change


                    ' Each control copies position and size from the row above, moved down by
                    ' iMove. Only the label is anchored without Right, so it does not stretch with
                    ' the form.
                    myLabel(i).Top = myLabel(i - 1).Top + iMove
                    myLabel(i).Left = myLabel(i - 1).Left
                    myLabel(i).Height = myLabel(i - 1).Height
                    myLabel(i).Width = myLabel(i - 1).Width
                    myLabel(i).TextAlign = myLabel(i - 1).TextAlign
                    myLabel(i).Anchor = AnchorStyles.Left Or AnchorStyles.Top

                    myText(i).Top = myText(i - 1).Top + iMove
                    myText(i).Left = myText(i - 1).Left
                    myText(i).Height = myText(i - 1).Height
                    myText(i).Width = myText(i - 1).Width
                    myText(i).Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right

                    myCombo(i).Top = myCombo(i - 1).Top + iMove
                    myCombo(i).Left = myCombo(i - 1).Left
                    myCombo(i).Height = myCombo(i - 1).Height
                    myCombo(i).Width = myCombo(i - 1).Width
                    myCombo(i).Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right

                    myDate(i).Top = myDate(i - 1).Top + iMove
                    myDate(i).Left = myDate(i - 1).Left
                    myDate(i).Height = myDate(i - 1).Height
                    myDate(i).Width = myDate(i - 1).Width
                    myDate(i).Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right

                    ' The form grows by one pitch for each extra row and moves up by half a pitch
                    ' to stay centred. For example, five properties with a pitch of 26 add 104 to
                    ' the height and raise the top by 52.
                    Me.Height = Me.Height + iMove
                    Me.Top = Me.Top - (iMove / 2)

                    myLabel(i).Visible = True

                Else
                    ' Row 0 Tags are the string "0". Handlers assign Tag to an Integer, so the
                    ' string converts to 0.
                    myText.Add(Text1)
                    Text1.Tag = "0"
                    myCombo.Add(Combo1)
                    Combo1.Tag = "0"
                    If myPropertyOptions.DropDownLength > 0 Then
                        myCombo(0).MaxDropDownItems = myPropertyOptions.DropDownLength
                    End If
                    myLabel.Add(Label1)
                    Label1.Tag = "0"
                    myDate.Add(Date1)
                    Date1.Tag = "0"

                End If


                ' Types 0, 3 and 4 are plain text, rounded number and padded number, all edited in
                ' the text box. Mandatory rows start red and turn white through CheckValues.
                If myProperties(i).PropertyType = 0 Or myProperties(i).PropertyType = 3 Or myProperties(i).PropertyType = 4 Then
                    ' Free-form text or number
                    myText(i).Visible = True
                    myCombo(i).Visible = False
                    myDate(i).Visible = False
                    If myProperties(i).Mandatory Then
                        myText(i).BackColor = Color.Red
                    Else
                        myText(i).BackColor = Color.White
                    End If
                    ' CalcMassProps runs only for a part row named Length, and receives that row's
                    ' NumberFormat.
                    If myProperties(i).Name = "Length" And Part.GetType = swDocumentTypes_e.swDocPART Then
                        Call CalcMassProps(myCustPropMgr, myProperties(i).NumberFormat)
                    End If

                ElseIf myProperties(i).PropertyType = 1 Or myProperties(i).PropertyType = 2 Then
                    ' Text/Number Combo Box or choice
                    Dim iFixedCode As Boolean
                    Dim myValues() As String

                    iFixedCode = False
                    ' The shape of the first list entry picks the mode. One tab (two fields) marks
                    ' a code list, and every entry's first field is shown. Otherwise only entries
                    ' without a tab are shown. For example, with a first entry "X\tY\tZ",
                    ' three-field entries are left out and wait for Combo1_SelectedIndexChanged to
                    ' fill them once their parent is chosen. An empty List throws here and lands
                    ' in the Catch.
                    myValues = Split(myProperties(i).List(0), vbTab)
                    If UBound(myValues) = 1 Then iFixedCode = True

                    myText(i).Visible = False
                    myCombo(i).Visible = True
                    myDate(i).Visible = False

                    If myProperties(i).PropertyType = 1 Then
                        myCombo(i).DropDownStyle = ComboBoxStyle.DropDown
                    Else
                        myCombo(i).DropDownStyle = ComboBoxStyle.DropDownList
                    End If

                    ' In code-list mode, items are added in List order, so SelectedIndex can later
                    ' index back into List to find the second field.
                    For j As Integer = 0 To myProperties(i).List.Count - 1

                        myValues = Split(myProperties(i).List(j), vbTab)

                        If iFixedCode Or UBound(myValues) = 0 Then
                            myCombo(i).Items.Add(myValues(0))
                        End If

                    Next

                    myCombo(i).BackColor = Color.White
                    If myProperties(i).Mandatory Then
                        myCombo(i).BackColor = Color.Red
                    End If

                ElseIf myProperties(i).PropertyType = 7 Then
                    ' External Data Source
                    myText(i).Visible = False
                    myCombo(i).Visible = True
                    myDate(i).Visible = False

                    ' Type 7 is a fixed pick list filled from the first column of the definition's
                    ' database query.
                    myCombo(i).DropDownStyle = ComboBoxStyle.DropDownList
                    myCombo(i).Items.AddRange(GetDatabaseValues(myProperties(i).DBConnectionString, myProperties(i).DBQuery).ToArray)

                    myCombo(i).BackColor = Color.White
                    If myProperties(i).Mandatory Then
                        myCombo(i).BackColor = Color.Red
                    End If


                ElseIf myProperties(i).PropertyType = 6 Then
                    ' User Name
                    myText(i).Visible = True
                    myCombo(i).Visible = False
                    myDate(i).Visible = False

                    myText(i).BackColor = Color.White
                    If myProperties(i).Mandatory Then
                        ' A mandatory user row is read-only, so FormClosing neither checks nor
                        ' reformats it.
                        myText(i).ReadOnly = True
                    End If

                    For j As Integer = 0 To myProperties(i).List.Count - 1
                        Dim myUsers() As String

                        myUsers = Split(myProperties(i).List(j), vbTab)

                        ' Named user
                        If UBound(myUsers) >= 1 Then
                            ' List entries are "login\tshown name". The first entry whose login
                            ' matches the Windows user name sets the text, with any letter case.
                            If Environment.UserName = myUsers(0) Then
                                myText(i).Text = myUsers(1)
                            End If
                        End If
                    Next

                ElseIf myProperties(i).PropertyType = 5 Then
                    ' Date
                    myText(i).Visible = True
                    myCombo(i).Visible = False

                    myText(i).BackColor = Color.White
                    If myProperties(i).Mandatory Then
                        ' A mandatory date is fixed to today in the definition's DateFormat, and
                        ' no picker is shown. Otherwise the picker is shown and Date1_Change
                        ' copies its value into the read-only text box, whose text is what gets
                        ' saved.
                        myText(i).Text = Format(Now, myProperties(i).DateFormat)
                    Else
                        myDate(i).Visible = True
                    End If
                    myText(i).ReadOnly = True

                End If

                ' From here on, the label Tag holds the property name and not the index.
                ' FormClosing and btnNumber_Click use it as the property key, while the handlers
                ' still read the index from the other controls' Tags.
                myLabel(i).Tag = myProperties(i).Name
                myLabel(i).Text = myProperties(i).Name & ":"

            Next

            ' this is the Part Number
            If isNew Then
                ' A new document takes either the prefix plus the next number from the file, which
                ' GetNextNumber reserves by appending it, or a run of the generator, unless
                ' DontRunImmediately leaves that to the button.
                tNumber.Enabled = True
                btnBrowse.Enabled = True
                If myPropertyOptions.UseNumbering Then
                    If File.Exists(myNumFilename) And myPropertyOptions.NumberExe = "" Then
                        ' this is numbering using number file
                        tNumber.Text = myNumPrefix & GetNextNumber(myNumFilename)
                    ElseIf myPropertyOptions.NumberExe <> "" And Not myPropertyOptions.DontRunImmediately Then
                        ' this is numbering using executable/script, so we'll run it!
                        btnNumber_Click(Me, New EventArgs)
                    End If
                End If
            Else
                ' An existing document keeps its stored number read-only. The browse button stays
                ' only for a virtual save, where the file still has to be placed.
                tNumber.Text = GetVariable(myCustPropMgr, "Number")
                tNumber.ReadOnly = True
                If Not isVirtualSave Then
                    btnBrowse.Visible = False
                End If
            End If


            ' retrieve custom properties
            For i = 0 To myProperties.Count - 1

                ' Runs after the rows are built, so stored values override defaults and generator
                ' output. TabIndex = i gives the tab order of the definitions.
                If myProperties(i).PropertyType = 0 Or myProperties(i).PropertyType = 3 Or myProperties(i).PropertyType = 4 Then
                    ' A blank stored value keeps what the generator filled in above.
                    myVar = GetVariable(myCustPropMgr, myProperties(i).Name)
                    If myVar <> "" Then myText(i).Text = myVar
                    myText(i).TabIndex = i
                ElseIf myProperties(i).PropertyType = 6 Or myProperties(i).PropertyType = 5 Then
                    myVar = GetVariable(myCustPropMgr, myProperties(i).Name)
                    If myVar <> "" Then
                        myText(i).Text = myVar
                    End If
                    myText(i).TabIndex = i
                ElseIf myProperties(i).PropertyType = 1 Or myProperties(i).PropertyType = 2 Or myProperties(i).PropertyType = 7 Then
                    Dim j As Integer = -1
                    myVar = GetVariable(myCustPropMgr, myProperties(i).Name)
                    If myVar <> "" Then
                        ' Matching ignores case. If several items match, the last one wins.
                        For k As Integer = 0 To myCombo(i).Items.Count - 1
                            If myCombo(i).Items(k) = myVar Then j = k
                        Next
                        ' Setting SelectedIndex fires Combo1_SelectedIndexChanged, which refills
                        ' the dependent lists of later rows. Because this loop runs in row order,
                        ' a parent's stored value narrows a dependent list before that dependent's
                        ' own stored value is looked up in it.
                        If j >= 0 Then
                            myCombo(i).SelectedIndex = j
                        Else
                            ' Add the value that's not in the list to the top
                            j = myCombo(i).Items.Add(myVar)
                            ' Items.Add returns the new item's index, and that index is selected,
                            ' so a stored value outside the list is still shown and saved back
                            ' unchanged.
                            myCombo(i).SelectedIndex = j
                        End If
                    End If
                    myCombo(i).TabIndex = i
                End If
            Next
        Catch ex As Exception
            ' Any failure while building rows lands here, and rows after the failing one stay
            ' unbuilt. Rows before it may not hold their stored values yet, so every row is
            ' hidden and dropped: closing then writes no property over a stored one.
            MsgBox("Error reading Properties text file. Please examine it and try again - " & ex.Message)
            For k As Integer = 0 To myDate.Count - 1
                myLabel(k).Visible = False : myText(k).Visible = False : myCombo(k).Visible = False : myDate(k).Visible = False
            Next
            myProperties.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Runs on every close. OK validates, reformats and writes all rows, then the extra properties,
    ''' then the Number, and finally names the file or title. Setting e.Cancel keeps the form open
    ''' with its rows intact, so the user can correct a field and press OK again.
    ''' </summary>
    Private Sub frmProperties_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim pos As Integer
        Dim i As Integer
        Dim myName As String
        Dim myCustPropVal As String = ""
        Dim iNum As Double
        Dim dNum As Double
        Dim myProp As String
        Dim myPropVal As String
        Dim myMat1 As String = ""
        Dim myPartDesc As String = ""
        Dim myFilename As String
        Dim myExt As String = ""
        Dim ret As DialogResult
        Dim myCustPropMgr As SolidWorks.Interop.sldworks.CustomPropertyManager
        Dim myValues() As String

        ''''''''''''''''''''''''''''''''''''''''
        ' Valid data entry on OK ?
        ''''''''''''''''''''''''''''''''''''''''

        'Create the custom property manager for this document
        If Part.GetType = swDocumentTypes_e.swDocDRAWING Then
            myCustPropMgr = Part.Extension.CustomPropertyManager("")
        Else
            myCustPropMgr = Part.Extension.CustomPropertyManager(myConfig)
        End If

        'save window position
        SaveSetting("DraleFen", "PropertySettings", "WindowLeft", Me.Left)
        ' Window geometry is saved on every close, cancel included, and restored in
        ' frmProperties_Shown.
        SaveSetting("DraleFen", "PropertySettings", "WindowTop", Me.Top)
        SaveSetting("DraleFen", "PropertySettings", "WindowHeight", Me.Height)
        SaveSetting("DraleFen", "PropertySettings", "WindowWidth", Me.Width)

        'If it's not OK, return, gracefully
        If Me.DialogResult <> DialogResult.OK Then
            ' A cancel writes nothing and gives back any number this form reserved in a number
            ' file.
            DeleteNumber()
            Exit Sub
        Else
            'save Material property for Part text replacement
            myMat1 = GetVariable(myCustPropMgr, "Material")

        End If
        ' Check entered Number
        If tNumber.Text = "" And isNew Then
            ' An empty number blocks only new documents, whose number becomes the file name.
            MsgBox("Number cannot be blank.")
            tNumber.Focus()
            e.Cancel = True
            Exit Sub
        End If

        ' Checks and formats first, so nothing is written while any mandatory field is still
        ' blank.
        For i = 0 To myProperties.Count - 1

            myName = Me.myLabel(i).Tag

            ' Now check Mandatory fields and format the output as required
            If myText(i).Visible And Not myText(i).ReadOnly Then
                ' Only visible, editable text boxes are checked. Read-only user and date rows and
                ' all combo rows pass here.
                If Not CheckValues(i) Then
                    MsgBox(myName & " cannot be blank.")
                    myText(i).Focus()
                    e.Cancel = True
                    Exit Sub
                Else
                    If myProperties(i).StringFormat = 1 Then
                        ' Lowercasing first lets title case also change words typed in all
                        ' capitals. For example, "STEEL PLATE" becomes "Steel Plate".
                        myText(i).Text = System.Globalization.CultureInfo.CurrentCulture.TextInfo.ToTitleCase(LCase(myText(i).Text))
                    ElseIf myProperties(i).StringFormat = 2 Then
                        myText(i).Text = UCase(myText(i).Text)
                    ElseIf myProperties(i).StringFormat = 3 Then
                        myText(i).Text = LCase(myText(i).Text)
                    End If
                End If
            End If

            ' The description is kept for FileNameIncDesc, and the match ignores case.
            If myName = "Description" Then myPartDesc = myText(i).Text

        Next

        ' Save information now...
        For i = 0 To myProperties.Count - 1

            ' The label Tag now holds the property name, which is the key written to the document.
            myName = Me.myLabel(i).Tag

            ' Which control is visible decides the source of a row: the text box for types 0 and 3
            ' to 6, or the combo for list and database rows.
            If myText(i).Visible Then
                If myProperties(i).PropertyType = 0 Then
                    myCustPropVal = Me.myText(i).Text
                ElseIf myProperties(i).PropertyType = 3 Then
                    ' Number Rounded
                    dNum = Val(Me.myText(i).Text)
                    ' Val reads the leading number and gives 0 for non-numeric text. For example,
                    ' "3.14159" with NumberFormat 2 is stored as "3.14".
                    myCustPropVal = Math.Round(dNum, myProperties(i).NumberFormat)
                ElseIf myProperties(i).PropertyType = 4 Then
                    ' Number Padded
                    iNum = Val(Me.myText(i).Text)
                    ' Pads with zeros to NumberFormat digits. For example, "42" with NumberFormat
                    ' 4 becomes "0042".
                    myCustPropVal = Format(iNum, New String("0"c, myProperties(i).NumberFormat))
                ElseIf myProperties(i).PropertyType = 6 Then
                    myCustPropVal = Me.myText(i).Text
                ElseIf myProperties(i).PropertyType = 5 Then
                    myCustPropVal = Me.myText(i).Text
                End If

                SetVariable(myCustPropMgr, Me.myLabel(i).Tag, myCustPropVal)

            ElseIf myCombo(i).Visible Then
                If myProperties(i).PropertyType = 7 Then
                    SetVariable(myCustPropMgr, Me.myLabel(i).Tag, myCombo(i).Text)
                Else
                    SetVariable(myCustPropMgr, Me.myLabel(i).Tag, Me.myCombo(i).Text)
                    ' In a code list, the selected entry's second field is split at its first "."
                    ' into a material database name and a material name. For example, "X.Y" gives
                    ' "X" and "Y", and the material is applied only to a part whose chosen text
                    ' differs from the Material read above.
                    myValues = Split(myProperties(i).List(0), vbTab)
                    If UBound(myValues) = 1 Then
                        ' The range check skips a stored value that Populate appended past the end
                        ' of List, because that value has no code entry.
                        If Me.myCombo(i).SelectedIndex >= 0 And Me.myCombo(i).SelectedIndex <= myProperties(i).List.Count - 1 Then
                            myValues = Split(myProperties(i).List(Me.myCombo(i).SelectedIndex), vbTab)
                            myPropVal = myValues(1)
                            pos = InStr(myPropVal, ".", CompareMethod.Text)
                            If pos > 0 Then
                                myProp = Strings.Left(myPropVal, pos - 1)
                                myPropVal = Mid(myPropVal, pos + 1)
                                If myProp <> "" And myPropVal <> "" Then
                                    If Me.myCombo(i).Text <> myMat1 And Part.GetType = swDocumentTypes_e.swDocPART Then
                                        myPart = Part
                                        myPart.SetMaterialPropertyName2("", myProp, myPropVal)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Extra properties are written after the rows, so one that shares a name with an unlisted
        ' property overwrites nothing set by a row.
        For i = 0 To myExtraProps.Count - 1
            SetVariable(myCustPropMgr, myExtraProps(i).Item, Me.myExtraProps(i).Data)
        Next

        ' Written after the extra properties, so the Number field wins over any Number pair sent
        ' back by the generator.
        If isNew Or isVirtualSave Then

            SetVariable(myCustPropMgr, "Number", Me.tNumber.Text)
            myFilename = Me.tNumber.Text
            ' With FileNameIncDesc, the name becomes number, underscore, description. For example,
            ' 1001 and Bracket give "1001_Bracket".
            If myPropertyOptions.FileNameIncDesc Then myFilename = myFilename & "_" & myPartDesc

            ' A real new document gets folder + name + the extension for its type, and that folder
            ' becomes the SolidWorks working directory and the stored default.
            If Not isVirtual And Not isVirtualSave Then
                If Part.GetType = swDocumentTypes_e.swDocPART Then
                    myExt = ".SLDPRT"
                End If
                If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                    myExt = ".SLDASM"
                End If
                If Part.GetType = swDocumentTypes_e.swDocDRAWING Then
                    myExt = ".SLDDRW"
                End If
                If Strings.Right(tLocation.Text, 1) <> "\" Then tLocation.Text = tLocation.Text & "\"
                myFilename = tLocation.Text & myFilename & myExt
                swApp.SetCurrentWorkingDirectory(tLocation.Text)
                SaveSetting("DraleFen", "PropertySettings", "Path", tLocation.Text)
                ' With PromptForFilename set, no name is preset here. Otherwise an existing file
                ' must be confirmed, and answering No keeps the form open.
                If Not myPropertyOptions.PromptForFilename Then
                    ' Check if file already exists, and prompt the user whether to overwrite
                    If IO.File.Exists(myFilename) Then
                        ret = MessageBox.Show("Warning! File " & myFilename & " already exists. Do you want to overwrite it?", _
                            "Overwrite File?", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                        If ret = DialogResult.No Then
                            e.Cancel = True
                            Exit Sub
                        End If
                    End If
                    Part.SetSaveAsFileName(myFilename)
                End If
            ElseIf isVirtualSave Then
                If Part.GetType = swDocumentTypes_e.swDocPART Then
                    myExt = ".SLDPRT"
                End If
                If Part.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                    myExt = ".SLDASM"
                End If
                If Part.GetType = swDocumentTypes_e.swDocDRAWING Then
                    myExt = ".SLDDRW"
                End If
                If Strings.Right(tLocation.Text, 1) <> "\" Then tLocation.Text = tLocation.Text & "\"
                myFilename = tLocation.Text & myFilename & myExt
                swApp.SetCurrentWorkingDirectory(tLocation.Text)
                SaveSetting("DraleFen", "PropertySettings", "Path", tLocation.Text)
                ' A virtual save only passes the full path on through myVirtualFileName, and sets
                ' no document name.
                myVirtualFileName = myFilename
            Else
                ' A virtual document that is not being saved gets the name as its title, and the
                ' name is also kept in myVirtualNumber.
                Part.SetTitle2(myFilename)
                myVirtualNumber = myFilename
            End If

        End If
    End Sub

    ' Only once the form has closed: after a refused OK its rows stay live.
    Private Sub frmProperties_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Integer
        ' Starts at 1 because row 0 controls are wired through Handles and not through AddHandler.
        For i = 1 To myText.Count - 1
            RemoveHandler myText(i).TextChanged, AddressOf Text1_TextChanged
            RemoveHandler myCombo(i).TextChanged, AddressOf Combo1_SelectedIndexChanged
            RemoveHandler myCombo(i).SelectedIndexChanged, AddressOf Combo1_SelectedIndexChanged
            RemoveHandler myDate(i).ValueChanged, AddressOf Date1_Change

        Next
    End Sub

    Private Sub Text1_TextChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles Text1.TextChanged

        Dim i As Integer

        ' sender.tag is read late-bound and converted to the row index.
        i = sender.tag

        CheckValues(i)

    End Sub

    ''' <summary>
    ''' Returns False only for a mandatory row with empty text, and paints that row red. Any other
    ''' row is True, and a mandatory row that has text is painted white again.
    ''' </summary>
    Private Function CheckValues(ByRef i As Integer) As Boolean
        CheckValues = True

        If myProperties(i).Mandatory Then

            If myText(i).Text = "" Then
                myText(i).BackColor = Color.Red
                CheckValues = False
            Else
                myText(i).BackColor = Color.White
            End If

        End If

    End Function

    ''' <summary>
    ''' Scans every line for the highest value, adds one, pads to the length of the last line read,
    ''' and appends the result to the file so the number counts as taken. For example, lines "0012"
    ''' and "0007" give 12 + 1 padded to four digits, "0013".
    ''' </summary>
    Private Function GetNextNumber(ByVal myFile As String) As String
        Dim myNumberString As String = ""
        Dim myNumber As Integer = 0
        Dim mReader As StreamReader
        Dim mWriter As StreamWriter

        mReader = New System.IO.StreamReader(myFile, True)

        ' Val keeps only each line's leading number, so a line without digits counts as 0.
        Do While Not mReader.Peek = -1
            myNumberString = mReader.ReadLine()
            If Val(myNumberString) > myNumber Then
                myNumber = Val(myNumberString)
            End If
        Loop

        mReader.Close()

        myNumber = myNumber + 1

        GetNextNumber = Format(myNumber, New String("0"c, Len(myNumberString)))

        ' Opened in append mode, so earlier numbers stay in the file.
        mWriter = New System.IO.StreamWriter(myFile, True)

        mWriter.WriteLine(GetNextNumber)

        myAutoNumber = GetNextNumber
        myAutoNumberFile = myFile

        mWriter.Close()

    End Function
    ''' <summary>
    ''' Rewrites the number file without the number this form reserved, through a temp file that
    ''' then replaces the original. Any error is shown and ends the routine.
    ''' </summary>
    Private Sub DeleteNumber()
        Dim myNumberString As String = ""
        Dim mReader As StreamReader
        Dim mWriter As StreamWriter
        Dim myTempFile As String

        ' Does nothing unless GetNextNumber ran during this Populate and its file still exists.
        If myAutoNumber <> "" And IO.File.Exists(myAutoNumberFile) Then

            'Delete or create the Temp file
            Try
                ' The temp file sits next to the number file, with "-temp" before ".txt" in any
                ' letter case.
                myTempFile = Replace(myAutoNumberFile, ".txt", "-temp.txt", 1, -1, CompareMethod.Text)
                ' A number file without ".txt" would be its own temp file and be deleted below.
                If myTempFile = myAutoNumberFile Then myTempFile = myAutoNumberFile & "-temp.txt"

                If IO.File.Exists(myTempFile) Then
                    Try
                        IO.File.Delete(myTempFile)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                        Exit Sub
                    End Try
                End If

            Catch ex As Exception
                MsgBox(ex.ToString)
                Exit Sub
            End Try


            ' Every line equal to the reserved number is left out, including duplicates. The
            ' comparison ignores case through Option Compare Text.
            Try
                mReader = New System.IO.StreamReader(myAutoNumberFile, True)
                mWriter = New System.IO.StreamWriter(myTempFile, False)

                Do While Not mReader.Peek = -1
                    myNumberString = mReader.ReadLine()
                    If myNumberString <> myAutoNumber Then
                        mWriter.WriteLine(myNumberString)
                    End If
                Loop

                mReader.Close()
                mWriter.Close()

                ' The original is replaced only after both streams are closed, because open files
                ' cannot be deleted or moved.
                Try
                    IO.File.Delete(myAutoNumberFile)
                    IO.File.Move(myTempFile, myAutoNumberFile)
                Catch ex As Exception
                    MsgBox(ex.ToString)
                    Exit Sub
                End Try

            Catch ex As Exception
                If mReader IsNot Nothing Then mReader.Close()
                MsgBox(ex.ToString)
                Exit Sub
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Focus goes to the number when it is editable, otherwise to the first row's text with all of
    ''' it selected, or to its combo.
    ''' </summary>
    Private Sub frmProperties_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If Not tNumber.ReadOnly Then
            tNumber.Focus()
        ElseIf myText(0).Visible Then
            myText(0).Focus()
            myText(0).SelectionStart = 0
            myText(0).SelectionLength = Len(myText(0).Text)

        ElseIf myCombo(0).Visible Then
            myCombo(0).Focus()
        End If
        If Me.Top < 0 Then Me.Top = 0
        ' Restores the geometry saved on close, clamped so that the form cannot start off-screen
        ' or shorter than 100. The first time, the defaults are the current values.
        Me.Left = Math.Max(0, CInt(GetSetting("DraleFen", "PropertySettings", "WindowLeft", Me.Left)))
        Me.Top = Math.Max(0, CInt(GetSetting("DraleFen", "PropertySettings", "WindowTop", Me.Top)))
        Me.Height = Math.Max(100, CInt(GetSetting("DraleFen", "PropertySettings", "WindowHeight", Me.Height)))
        Me.Width = Math.Max(0, CInt(GetSetting("DraleFen", "PropertySettings", "WindowWidth", Me.Width)))

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Wired to both TextChanged and SelectedIndexChanged of every combo. It repaints a mandatory
    ''' combo and then refills the lists that depend on this row.
    ''' </summary>
    Private Sub Combo1_SelectedIndexChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles Combo1.SelectedIndexChanged, Combo1.TextChanged

        Dim i As Integer
        Dim ia As Integer
        Dim ib As Integer
        Dim myValues() As String
        Dim myKey As String


        i = sender.tag

        If myProperties(i).Mandatory Then

            If myCombo(i).Text = "" Then
                myCombo(i).BackColor = Color.Red
            Else
                myCombo(i).BackColor = Color.White
            End If

        End If
        myKey = myCombo(i).Text

        ' An empty choice leaves the dependent lists as they are.
        If myKey = "" Then Exit Sub

        ' filter any dependent lists for this Property
        For ia = i + 1 To myProperties.Count - 1

            ' Only later rows are searched, so a dependent list works only when its parent
            ' property comes before it.
            If myProperties(ia).PropertyType = 1 Or myProperties(ia).PropertyType = 2 Then

                ' A list whose first entry's first field is this property's name depends on it.
                ' Its entries are "parent\tkey\tvalue".
                myValues = Split(myProperties(ia).List(0), vbTab)

                'this is a dependent list item
                If myValues(0) = myProperties(i).Name Then
                    ' load dependent values list
                    myCombo(ia).Items.Clear()

                    ' Keeps the values whose key equals the current text. For example, with parent
                    ' P and entries "P\tA\tX", "P\tA\tY" and "P\tB\tZ", choosing A leaves X and Y.
                    For ib = 0 To myProperties(ia).List.Count - 1

                        myValues = Split(myProperties(ia).List(ib), vbTab)

                        If myValues(0) = myProperties(i).Name Then
                            If myValues(1) = myKey Then
                                myCombo(ia).Items.Add(myValues(2))
                            End If
                        End If
                    Next

                    ' select first item from the above list if the item is "mandatory"
                    If myCombo(ia).Items.Count > 0 And myProperties(ia).Mandatory = True Then
                        ' Selecting the first item fires this handler for that row too, so a chain
                        ' of mandatory dependent lists fills in one pass.
                        myCombo(ia).SelectedIndex = 0
                    End If
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' Fires on user edits only for shown pickers, because Populate hides the picker of a mandatory
    ''' date.
    ''' </summary>
    Private Sub Date1_Change(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles Date1.ValueChanged
        Dim i As Integer

        i = sender.Tag

        ' The formatted text is what FormClosing saves, not the picker value.
        myText(i).Text = Format(myDate(i).Value, myProperties(i).DateFormat)
    End Sub

    Private Sub Combo1_TextChanged(ByVal sender As Object, ByVal eventArgs As EventArgs)
        Dim i As Integer

        i = sender.tag

        If myProperties(i).Mandatory Then

            If myCombo(i).Text = "" Then
                myCombo(i).BackColor = Color.Red
            Else
                myCombo(i).BackColor = Color.White
            End If

        End If
    End Sub


    ''' <summary>
    ''' Talks to the external generator through two files beside its program. Input.txt gets
    ''' "Number,&lt;current&gt;" when a number is already typed, the program runs and is awaited,
    ''' and each "name,value" line of Output.txt then fills the number, the location, a matching row
    ''' or myExtraProps.
    ''' </summary>
    Private Sub btnNumber_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNumber.Click


        ' run the executable with an input file containing number information
        If Not IO.File.Exists(myPropertyOptions.NumberExe) Then

            MsgBox("Cannot find part number generator program: " & myPropertyOptions.NumberExe)
            Exit Sub

        End If

        ' An old Input.txt is removed first, so a blank number sends the generator no input file
        ' at all.
        Dim ResponseFilename As String = System.IO.Path.GetDirectoryName(myPropertyOptions.NumberExe) & "\Input.txt"  ' Used to communicate to the outside world on what it should search for
        If File.Exists(ResponseFilename) Then
            Try
                File.Delete(ResponseFilename)
            Catch ex As Exception
                MsgBox("Couldn't remove previous drawing information from " & ResponseFilename & vbCrLf & ex.ToString)
                Exit Sub
            End Try
        End If

        Dim myResponseWriter As StreamWriter

        If tNumber.Text <> "" Then
            myResponseWriter = New StreamWriter(ResponseFilename)
            myResponseWriter.WriteLine("Number," & tNumber.Text)
            myResponseWriter.Close()
        End If

        ' An old reply is deleted first, so only a reply from this run is read.
        Dim ReplyFileName = System.IO.Path.GetDirectoryName(myPropertyOptions.NumberExe) & "\Output.txt" ' This is the reply we expect from the other guy
        If IO.File.Exists(ReplyFileName) Then ' Remove previous responses
            Try
                IO.File.Delete(ReplyFileName)
            Catch ex As Exception
                MsgBox("Couldn't remove previous drawing information from " & ReplyFileName & vbCrLf & ex.ToString)
                Exit Sub
            End Try

        End If

        ' Run the number generator and wait for it to finish
        Try
            ' With Wait set to True, Shell blocks this form until the program exits. Quotes keep a
            ' path with spaces as one command.
            Shell(Chr(34) & myPropertyOptions.NumberExe & Chr(34), AppWinStyle.NormalFocus, True)
        Catch ex As Exception
            MsgBox("Error in generating part number: " & ex.Message)
            Exit Sub
        End Try

        ' OK, he's done, let's read the returned values
        Dim ResponseReader As System.IO.StreamReader
        Dim CurrentLine As String
        Dim myItems() As String
        Dim myValue As String
        Dim i As Integer

        ' myExtraProps is cleared only when a reply exists, so a run without a reply keeps the
        ' previous extras.
        If IO.File.Exists(ReplyFileName) Then
            myExtraProps.Clear()
            ResponseReader = New System.IO.StreamReader(ReplyFileName)

            Do While Not ResponseReader.EndOfStream
                CurrentLine = ResponseReader.ReadLine
                myItems = Split(CurrentLine, ",")
                ' Only lines with exactly one comma are used, so a value that contains a comma is
                ' skipped.
                If UBound(myItems) = 1 Then
                    ' Number and Location still go through the row search below. With no row of
                    ' that name, they are also added to myExtraProps.
                    If myItems(0) = "Number" Then
                        tNumber.Text = myItems(1)
                    End If
                    If myItems(0) = "Location" Then
                        tLocation.Text = myItems(1)
                    End If

                    ' The first row whose property name matches, in any letter case, takes the
                    ' value. A read-only text row keeps its own, and GoTo skips adding the pair as
                    ' an extra property.
                    For i = 0 To myProperties.Count - 1
                        myValue = Me.myLabel(i).Tag
                        If myValue = myItems(0) Then
                            ' A list row is told by its type: run from Populate, before the form is
                            ' shown, the generator finds no row Visible.
                            If myProperties(i).PropertyType = 1 Or myProperties(i).PropertyType = 2 Or myProperties(i).PropertyType = 7 Then
                                myCombo(i).Text = myItems(1)
                            ElseIf Not myText(i).ReadOnly Then
                                myText(i).Text = myItems(1)
                            End If
                            GoTo BreakThrough
                        End If
                    Next

                    ' this is not a Property - add it as a custom property
                    myExtraProps.Add(New clsComboItem(myItems(0), myItems(1)))
BreakThrough:
                End If
            Loop

            ResponseReader.Close()
        End If

    End Sub

    ''' <summary>
    ''' Returns the first column of every row the query reads, as strings. Connection problems are
    ''' shown in a message box, and a failed query gives whatever rows were read before the failure,
    ''' often none.
    ''' </summary>
    Private Function GetDatabaseValues(ByVal myConnectionString As String, ByVal myQuery As String) As List(Of String)
        GetDatabaseValues = New List(Of String)

        Dim myConn As New OleDbConnection
        Dim myCommand As OleDbCommand
        Dim myReader As OleDbDataReader

        Try
            myConn.ConnectionString = myConnectionString
            myConn.Open()
        Catch ex As Exception
            MsgBox("Error connecting to database:" & vbCrLf & ex.Message)
        End Try

        ' When the connection did not open, ExecuteReader below throws, and the empty Catch
        ' returns an empty list.
        If myConn.State <> ConnectionState.Open Then
            MsgBox("Error connecting to database")
        End If

        Try
            myCommand = New OleDbCommand
            myCommand.Connection = myConn
            myCommand.CommandText = myQuery
            myReader = myCommand.ExecuteReader
            Do While myReader.Read
                ' CStr throws on a database null, and that ends reading with the rows collected so
                ' far.
                GetDatabaseValues.Add(CStr(myReader.Item(0)))
            Loop

            myReader.Close()
        Catch ex As Exception

        End Try


        ' Closing here also covers the path where the query failed.
        myConn.Close()
    End Function
End Class
