Option Compare Text

Imports SolidWorks.Interop.swconst

''' <summary>
''' Editor for the property definitions. Every list below holds one entry per row at the same index,
''' and each row control's Tag holds that row number so the shared handlers can find their row. Row
''' 0 uses the designer controls; later rows are built by AddRow.
''' </summary>
Public Class frmPropertyDefinitions
    Private myProps As New List(Of TextBox)
    Private myTypes As New List(Of ComboBox)
    Private myMandatorys As New List(Of CheckBox)
    Private myDocTypes As New List(Of ComboBox)
    Private myLists As New List(Of Button)
    Private myListStrings As New List(Of List(Of String))
    Private myFormats As New List(Of Button)
    Private myFormatStrings As New List(Of String)
    Private myFormatNumbers As New List(Of String)
    Private myFormatDates As New List(Of String)
    Private myDBConnections As New List(Of String)
    Private myDBQueries As New List(Of String)
    Private myArrows As New List(Of Button)
    Private myRemoves As New List(Of Button)


    ''' <summary>
    ''' Saves only when closed with OK. Any failed check sets e.Cancel, so the dialog stays open and
    ''' nothing is written.
    ''' </summary>
    Private Sub frmPropertyDefinitions_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Save the properties file.

        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub

        Dim myPropDefs As New clsPropertyDefinitions
        Dim myProp As clsProperty, i As Integer

        'First check all input
        For i = 0 To myProps.Count - 1
            If myProps(i).Text = "" Then
                MsgBox("Please enter valid names for the properties.")
                e.Cancel = True
                Exit Sub
            End If
            If myTypes(i).SelectedIndex = -1 Then
                MsgBox("Please select valid types for the properties.")
                e.Cancel = True
                Exit Sub
            End If
            If myDocTypes(i).SelectedIndex = -1 Then
                MsgBox("Please select valid document types for the properties.")
                e.Cancel = True
                Exit Sub
            End If
            ' Editable Drop List (1) and Fixed Drop List (2) need at least one entry. The numbers
            ' are positions in the cType0 item list, and that position is what gets saved, so
            ' reordering those items changes the meaning of saved files.
            If (myTypes(i).SelectedIndex = 1 Or myTypes(i).SelectedIndex = 2) And _
             myListStrings(i).Count = 0 Then
                MsgBox("List """ & myProps(i).Text & """ needs the drop down list entering.")
                e.Cancel = True
                Exit Sub
            End If
        Next i


        'Populate the structure
        For i = 0 To myProps.Count - 1
            myProp = New clsProperty
            myProp.Name = myProps(i).Text
            ' Type and document type are stored as combo indexes, not as the displayed text.
            myProp.PropertyType = myTypes(i).SelectedIndex
            myProp.Mandatory = myMandatorys(i).Checked
            myProp.DocumentType = myDocTypes(i).SelectedIndex
            For Each s As String In myListStrings(i)
                myProp.List.Add(s)
            Next s
            ' Format values are kept as strings in the lists and turned back into integers here.
            myProp.StringFormat = CInt(myFormatStrings(i))
            myProp.NumberFormat = CInt(myFormatNumbers(i))
            myProp.DateFormat = myFormatDates(i)
            myProp.DBConnectionString = myDBConnections(i)
            myProp.DBQuery = myDBQueries(i)

            myPropDefs.Properties.Add(myProp)
        Next i

        'Serialize the config file
        Dim myWriter As New IO.StreamWriter(myPropertyDefinitionsFile)
        ' A serialization error is only shown. The writer is still closed, the form still closes,
        ' and myPropertyDefs is still replaced.
        Dim mySerializer As New Xml.Serialization.XmlSerializer(GetType(clsPropertyDefinitions))
        Try
            mySerializer.Serialize(myWriter, myPropDefs)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        myWriter.Close()

        'Copy these to our main structure
        myPropertyDefs = myPropDefs
    End Sub


    Private Sub frmPropertyDefinitions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Defaults for a new row: string format 0, number format 5, date "dd/MM/yyyy", and no
    ''' database link.
    ''' </summary>
    Private Sub AddRowDefaults()
        myFormatStrings.Add(CStr(0))
        myFormatNumbers.Add(CStr(5))
        myFormatDates.Add("dd/MM/yyyy")
        myDBConnections.Add("")
        myDBQueries.Add("")
    End Sub

    ''' <summary>
    ''' Must run before any AddRow, because AddRow copies position, size and items from the row
    ''' above. Row 0 gets AddRow's defaults; with Nothing, only row 0 is registered and left empty.
    ''' </summary>
    Public Sub Populate(ByVal myProp As clsPropertyDefinitions)
        myProps.Add(tProperty0)
        myTypes.Add(cType0)
        myMandatorys.Add(chkMandatory0)
        myDocTypes.Add(cDocType0)
        myLists.Add(btnList0)
        myListStrings.Add(New List(Of String))
        myFormats.Add(btnFormat0)
        myArrows.Add(btnUp0)
        myRemoves.Add(btnRemove0)

        AddRowDefaults()

        If myProp Is Nothing Then Exit Sub

        ' Row 0 reuses the designer controls, so new rows are only added from the second property
        ' on.
        For i As Integer = 0 To myProp.Properties.Count - 1
            'Add a row
            If i > 0 Then AddRow()
            'Populate
            myProps(i).Text = myProp.Properties(i).Name
            ' Setting SelectedIndex raises cType0_SelectedIndexChanged, which enables the List or
            ' Format button for this row.
            myTypes(i).SelectedIndex = myProp.Properties(i).PropertyType
            myMandatorys(i).Checked = myProp.Properties(i).Mandatory
            myDocTypes(i).SelectedIndex = myProp.Properties(i).DocumentType
            For Each s As String In myProp.Properties(i).List
                myListStrings(i).Add(s)
            Next s
            myFormatStrings(i) = CStr(myProp.Properties(i).StringFormat)
            myFormatNumbers(i) = CStr(myProp.Properties(i).NumberFormat)
            myFormatDates(i) = myProp.Properties(i).DateFormat
            ' A Date/Time property (type 5) saved without a format gets this default.
            If myTypes(i).SelectedIndex = 5 And myFormatDates(i) = "" Then myFormatDates(i) = "dd/MM/yyyy hh:mm:ss"
            myDBConnections(i) = myProp.Properties(i).DBConnectionString
            myDBQueries(i) = myProp.Properties(i).DBQuery
        Next i
    End Sub

    ''' <summary>
    ''' Appends one row under the last one, copying layout, anchors, items and tooltips from it.
    ''' Needs at least one existing row.
    ''' </summary>
    Private Sub AddRow()
        'Add another row of controls
        Dim myTextBox As TextBox, myComboBox As ComboBox, myCheckBox As CheckBox
        Dim myButton As Button, row As Integer, newRowY As Integer

        'Calculate the new index
        row = myProps.Count

        'Calculate the y distance betweeen rows
        myTextBox = New TextBox
        myTextBox.Tag = row
        ' The gap between rows is 6 pixels. For example, a textbox at Top 42 and height 20 has
        ' Bottom 62, so the new row's Top is 68 and newRowY is 26.
        myTextBox.Top = myProps(row - 1).Bottom + 6
        'Use the height of the new row as the row displacement
        newRowY = myTextBox.Top - myProps(row - 1).Top
        myTextBox.Left = myProps(row - 1).Left
        myTextBox.Width = myProps(row - 1).Width
        myTextBox.Anchor = myProps(row - 1).Anchor
        Panel1.Controls.Add(myTextBox)
        myProps.Add(myTextBox)

        myComboBox = New ComboBox
        myComboBox.Tag = row
        myComboBox.DropDownStyle = myTypes(row - 1).DropDownStyle
        myComboBox.Top = myTypes(row - 1).Top + newRowY
        myComboBox.Left = myTypes(row - 1).Left
        myComboBox.Width = myTypes(row - 1).Width
        myComboBox.Anchor = myTypes(row - 1).Anchor
        ' The items are copied so that index meanings match every other row.
        For Each o As Object In myTypes(row - 1).Items
            myComboBox.Items.Add(o)
        Next o
        myComboBox.MaxDropDownItems = myComboBox.Items.Count
        Panel1.Controls.Add(myComboBox)
        myTypes.Add(myComboBox)
        ' Only the type combo gets a handler. Document type changes need no reaction.
        AddHandler myComboBox.SelectedIndexChanged, AddressOf cType0_SelectedIndexChanged

        myCheckBox = New CheckBox
        myCheckBox.Tag = row
        myCheckBox.Top = myMandatorys(row - 1).Top + newRowY
        myCheckBox.Left = myMandatorys(row - 1).Left
        myCheckBox.Width = myMandatorys(row - 1).Width
        myCheckBox.Anchor = myMandatorys(row - 1).Anchor
        myCheckBox.Text = ""
        Panel1.Controls.Add(myCheckBox)
        myMandatorys.Add(myCheckBox)

        myComboBox = New ComboBox
        myComboBox.Tag = row
        myComboBox.DropDownStyle = myDocTypes(row - 1).DropDownStyle
        myComboBox.Top = myDocTypes(row - 1).Top + newRowY
        myComboBox.Left = myDocTypes(row - 1).Left
        myComboBox.Width = myDocTypes(row - 1).Width
        myComboBox.Anchor = myDocTypes(row - 1).Anchor
        For Each o As Object In myDocTypes(row - 1).Items
            myComboBox.Items.Add(o)
        Next o
        myComboBox.MaxDropDownItems = myComboBox.Items.Count
        Panel1.Controls.Add(myComboBox)
        myDocTypes.Add(myComboBox)

        myButton = New Button
        myButton.Tag = row
        myButton.Top = myLists(row - 1).Top + newRowY
        myButton.Left = myLists(row - 1).Left
        myButton.Width = myLists(row - 1).Width
        myButton.Anchor = myLists(row - 1).Anchor
        ' A new row has no type selected yet, so the List button starts disabled.
        myButton.Enabled = False
        ToolTip1.SetToolTip(myButton, ToolTip1.GetToolTip(myLists(row - 1)))
        myButton.Image = myLists(row - 1).Image
        AddHandler myButton.Click, AddressOf btnList0_Click
        Panel1.Controls.Add(myButton)
        myLists.Add(myButton)
        myListStrings.Add(New List(Of String))

        myButton = New Button
        myButton.Tag = row
        myButton.Top = myFormats(row - 1).Top + newRowY
        myButton.Left = myFormats(row - 1).Left
        myButton.Width = myFormats(row - 1).Width
        myButton.Anchor = myFormats(row - 1).Anchor
        ToolTip1.SetToolTip(myButton, ToolTip1.GetToolTip(myFormats(row - 1)))
        myButton.Image = myFormats(row - 1).Image
        AddHandler myButton.Click, AddressOf btnFormat0_Click
        Panel1.Controls.Add(myButton)
        myFormats.Add(myButton)
        AddRowDefaults()

        myButton = New Button
        myButton.Tag = row
        myButton.Top = myArrows(row - 1).Top + newRowY
        myButton.Left = myArrows(row - 1).Left
        myButton.Width = myArrows(row - 1).Width
        myButton.Anchor = myArrows(row - 1).Anchor
        ToolTip1.SetToolTip(myButton, ToolTip1.GetToolTip(myArrows(row - 1)))
        myButton.Image = myArrows(row - 1).Image
        AddHandler myButton.Click, AddressOf btnUp0_Click
        Panel1.Controls.Add(myButton)
        myArrows.Add(myButton)

        myButton = New Button
        myButton.Tag = row
        myButton.Top = myRemoves(row - 1).Top + newRowY
        myButton.Left = myRemoves(row - 1).Left
        myButton.Width = myRemoves(row - 1).Width
        myButton.Anchor = myRemoves(row - 1).Anchor
        ToolTip1.SetToolTip(myButton, ToolTip1.GetToolTip(myRemoves(row - 1)))
        myButton.Image = myRemoves(row - 1).Image
        AddHandler myButton.Click, AddressOf btnRemove0_Click
        Panel1.Controls.Add(myButton)
        myRemoves.Add(myButton)

        'Resize the form and move if needed
        Me.Top = Math.Max(0, Me.Top - newRowY / 2)
        ' The form moves up by half a row (26 / 2 = 13) so it grows about its centre. Top is
        ' clamped at 0 and the height is capped at the working area; beyond that, Panel1 scrolls.
        Me.Height = Math.Min(Screen.PrimaryScreen.WorkingArea.Height, Me.Height + newRowY)

    End Sub

    Private Sub cType0_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cType0.DropDown

    End Sub

    ''' <summary>
    ''' Shared by every row's type combo; the row comes from the sender's Tag. Types 1, 2, 6 and 7
    ''' are edited with the List button and have no format. Every other type uses the Format button
    ''' instead.
    ''' </summary>
    Private Sub cType0_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cType0.SelectedIndexChanged
        Dim i As Integer = CInt(sender.tag)
        'Enable or disable the List option button depending what we have
        If myTypes(i).SelectedIndex = 1 Or myTypes(i).SelectedIndex = 2 Or _
         myTypes(i).SelectedIndex = 6 Or myTypes(i).SelectedIndex = 7 Then
            myLists(i).Enabled = True
        Else
            myLists(i).Enabled = False
        End If

        'Enable or disabled Format option button depending what we have
        If myTypes(i).SelectedIndex = 1 Or myTypes(i).SelectedIndex = 2 Or _
         myTypes(i).SelectedIndex = 6 Or myTypes(i).SelectedIndex = 7 Then
            myFormats(i).Enabled = False
        Else
            myFormats(i).Enabled = True
        End If
    End Sub

    Private Sub cType0_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cType0.TextChanged

    End Sub

    ''' <summary>
    ''' What the List button opens depends on the row type: list entries (1, 2), user lookup keys
    ''' (6) or a database link (7). Cancelling leaves the row unchanged.
    ''' </summary>
    Private Sub btnList0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnList0.Click
        Dim i As Integer, result As DialogResult
        i = CInt(sender.tag)
        If myTypes(i).SelectedIndex = 1 Or myTypes(i).SelectedIndex = 2 Then
            'Editable or Fixed drop-down list, so use frmPropertyList
            Dim myList As New frmPropertyList
            Dim j As Integer, myPropDefs As New clsPropertyDefinitions, myProp As clsProperty

            'Make a temporary copy of the current property definitions so we can pass this to the properties
            'dialogs which refer up the chain. Don't want to copy the ones currently being edited
            For j = 0 To i - 1
                If myTypes(j).SelectedIndex = 1 Or myTypes(j).SelectedIndex = 2 Then
                    myProp = New clsProperty
                    myProp.Name = myProps(j).Text
                    myProp.List.AddRange(myListStrings(j).ToArray)
                    myPropDefs.Properties.Add(myProp)
                End If
            Next j

            myList.PopulatePreviousLists(myPropDefs, myListStrings(i))

            result = myList.ShowDialog()
            If result <> Windows.Forms.DialogResult.OK Then Exit Sub

            'Populated the drop down
            myListStrings(i).Clear()
            myListStrings(i).AddRange(myList.ReturnList.ToArray)
        ElseIf myTypes(i).SelectedIndex = 6 Then
            'The type is a lookup, so get the key from the user
            Dim myUser As New frmPropertyUser
            myUser.PopulatePreviousLists(myListStrings(i))
            result = myUser.ShowDialog()
            If result <> Windows.Forms.DialogResult.OK Then Exit Sub

            'Populate the list
            myListStrings(i).Clear()
            myListStrings(i).AddRange(myUser.ReturnList.ToArray)
        ElseIf myTypes(i).SelectedIndex = 7 Then
            'The type is a database link, so get the connection and query from the user
            Dim myDatabase As New frmPropertyDatabaseLink
            ' The connection and query are kept in their own lists, not in myListStrings.
            myDatabase.tConnectionString.Text = myDBConnections(i)
            myDatabase.tQuery.Text = myDBQueries(i)

            result = myDatabase.ShowDialog()
            If result <> Windows.Forms.DialogResult.OK Then Exit Sub

            myDBConnections(i) = myDatabase.tConnectionString.Text
            myDBQueries(i) = myDatabase.tQuery.Text
        End If
    End Sub

    Private Sub btnFormat0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFormat0.Click
        'Call the property formats dialog.
        Dim myFormat As New frmPropertyFormat, result As DialogResult, i As Integer
        ' The Format button is shared by all rows, and the row comes from the sender's Tag.
        i = CInt(sender.tag)
        'Only call it if the property type has formatting. Pass the type across.
        If myTypes(i).SelectedIndex = 1 Or myTypes(i).SelectedIndex = 2 Or _
         myTypes(i).SelectedIndex = 6 Or myTypes(i).SelectedIndex = 7 Then
            'Drop-down lists have no formatting
            Exit Sub
        End If

        'Call with the relevant paramters
        myFormat.Populate(myTypes(i).SelectedIndex, CInt(myFormatStrings(i)), CInt(myFormatNumbers(i)), myFormatDates(i))
        result = myFormat.ShowDialog()
        If result <> Windows.Forms.DialogResult.OK Then Exit Sub

        'Take the results
        If myFormat.RadioButton1.Checked Then myFormatStrings(i) = CStr(0)
        ' RadioButton1 to RadioButton4 map to string formats 0 to 3. If none is checked, the old
        ' value is kept.
        If myFormat.RadioButton2.Checked Then myFormatStrings(i) = CStr(1)
        If myFormat.RadioButton3.Checked Then myFormatStrings(i) = CStr(2)
        If myFormat.RadioButton4.Checked Then myFormatStrings(i) = CStr(3)
        myFormatNumbers(i) = CStr(myFormat.NumericUpDown1.Value)
        myFormatDates(i) = myFormat.tDateFormat.Text

    End Sub

    ''' <summary>
    ''' Swaps values with the row above. The controls stay in place and keep their Tags. Setting
    ''' SelectedIndex re-runs the type handler for both rows.
    ''' </summary>
    Private Sub btnUp0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUp0.Click
        'Moving up the list
        Dim i As Integer, myPropName As String, myPropType As Integer, myMandatory As Boolean, myDocType As Integer
        Dim myList As New List(Of String), myFormatString As Integer, myFormatNumber As Integer, myFormatDate As String
        Dim myDBConnection As String, myDBQuery As String

        i = CInt(sender.tag)
        'Nothing to do in row 0
        If i = 0 Then Exit Sub

        'Get the values of row i
        myPropName = myProps(i).Text
        myPropType = myTypes(i).SelectedIndex
        myMandatory = myMandatorys(i).Checked
        myDocType = myDocTypes(i).SelectedIndex
        myList.AddRange(myListStrings(i).ToArray)
        myFormatString = CInt(myFormatStrings(i))
        myFormatNumber = CInt(myFormatNumbers(i))
        myFormatDate = myFormatDates(i)
        myDBConnection = myDBConnections(i)
        myDBQuery = myDBQueries(i)

        'Reposition row i
        myProps(i).Text = myProps(i - 1).Text
        myTypes(i).SelectedIndex = myTypes(i - 1).SelectedIndex
        myMandatorys(i).Checked = myMandatorys(i - 1).Checked
        myDocTypes(i).SelectedIndex = myDocTypes(i - 1).SelectedIndex
        myListStrings(i).Clear()
        myListStrings(i).AddRange(myListStrings(i - 1).ToArray)
        myFormatStrings(i) = myFormatStrings(i - 1)
        myFormatNumbers(i) = myFormatNumbers(i - 1)
        myFormatDates(i) = myFormatDates(i - 1)
        myDBConnections(i) = myDBConnections(i - 1)
        myDBQueries(i) = myDBQueries(i - 1)

        'Reposition row up 1
        myProps(i - 1).Text = myPropName
        myTypes(i - 1).SelectedIndex = myPropType
        myMandatorys(i - 1).Checked = myMandatory
        myDocTypes(i - 1).SelectedIndex = myDocType
        myListStrings(i - 1).Clear()
        myListStrings(i - 1).AddRange(myList.ToArray)
        ' The integer values are stored back as strings.
        myFormatStrings(i - 1) = myFormatString
        myFormatNumbers(i - 1) = myFormatNumber
        myFormatDates(i - 1) = myFormatDate
        myDBConnections(i - 1) = myDBConnection
        myDBQueries(i - 1) = myDBQuery

    End Sub

    ''' <summary>
    ''' Deletes by shifting every later row's values up one place and then removing the last row's
    ''' controls. Because of this, the designer row 0 controls are never removed.
    ''' </summary>
    Private Sub btnRemove0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemove0.Click
        Dim i As Integer, j As Integer, displacement As Integer
        If myProps.Count = 1 Then
            MsgBox("You cannot delete the last property.")
            Exit Sub
        End If
        i = CInt(sender.tag)
        ' The shrink step is the combo height plus the 6 pixel gap.
        displacement = myTypes(0).Height + 6

        'Move this row's values and the subsequent rows' values up one
        For j = i To myProps.Count - 2
            myProps(j).Text = myProps(j + 1).Text
            myTypes(j).SelectedIndex = myTypes(j + 1).SelectedIndex
            myMandatorys(j).Checked = myMandatorys(j + 1).Checked
            myDocTypes(j).SelectedIndex = myDocTypes(j + 1).SelectedIndex
            myListStrings(j).Clear()
            myListStrings(j).AddRange(myListStrings(j + 1).ToArray)
            myFormatStrings(j) = myFormatStrings(j + 1)
            myFormatNumbers(j) = myFormatNumbers(j + 1)
            myFormatDates(j) = myFormatDates(j + 1)
            myDBConnections(j) = myDBConnections(j + 1)
            myDBQueries(j) = myDBQueries(j + 1)

            'Set the Tag of these elements
            myProps(j).Tag = j
            myTypes(j).Tag = j
            myMandatorys(j).Tag = j
            myDocTypes(j).Tag = j
            myLists(j).Tag = j
            myFormats(j).Tag = j
            myArrows(j).Tag = j
            myRemoves(j).Tag = j
        Next j

        'Remove the last row's elements
        j = myProps.Count - 1
        Panel1.Controls.Remove(myProps(j))
        Panel1.Controls.Remove(myTypes(j))
        Panel1.Controls.Remove(myMandatorys(j))
        Panel1.Controls.Remove(myDocTypes(j))
        Panel1.Controls.Remove(myLists(j))
        Panel1.Controls.Remove(myFormats(j))
        Panel1.Controls.Remove(myArrows(j))
        Panel1.Controls.Remove(myRemoves(j))
        'Remove Event handler

        RemoveHandler myTypes(j).SelectedIndexChanged, AddressOf cType0_SelectedIndexChanged
        RemoveHandler myLists(j).Click, AddressOf btnList0_Click
        RemoveHandler myFormats(j).Click, AddressOf btnFormat0_Click
        RemoveHandler myArrows(j).Click, AddressOf btnUp0_Click
        RemoveHandler myRemoves(j).Click, AddressOf btnRemove0_Click

        myProps.RemoveAt(j)
        myTypes.RemoveAt(j)
        myMandatorys.RemoveAt(j)
        myDocTypes.RemoveAt(j)
        myLists.RemoveAt(j)
        myListStrings.RemoveAt(j)
        myFormats.RemoveAt(j)
        myFormatStrings.RemoveAt(j)
        myFormatNumbers.RemoveAt(j)
        myFormatDates.RemoveAt(j)
        myDBConnections.RemoveAt(j)
        myDBQueries.RemoveAt(j)
        myArrows.RemoveAt(j)
        myRemoves.RemoveAt(j)

        'Resize and move form
        Me.Top = Me.Top + displacement / 2
        Me.Height = Me.Height - displacement
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        AddRow()
    End Sub

    Private Sub cDocType0_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cDocType0.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' On a read error, the user gets a message and the current rows stay as they were.
    ''' </summary>
    Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
        Dim myDialog As New OpenFileDialog, result As DialogResult
        myDialog.Filter = "Text Files (*.txt)|*.txt"
        myDialog.InitialDirectory = myAppPath
        result = myDialog.ShowDialog

        If result <> Windows.Forms.DialogResult.OK Then Exit Sub

        'Try reading the file
        Try
            ReadPropertiesFile(myDialog.FileName)
        Catch ex As Exception
            swApp.SendMsgToUser2("Error reading " & myDialog.FileName, swMessageBoxIcon_e.swMbStop, swMessageBoxBtn_e.swMbOk)
        End Try
    End Sub

    ''' <summary>
    ''' Parses a legacy text definition file and then rebuilds all rows from it.
    ''' </summary>
    Private Sub ReadPropertiesFile(ByVal myFile As String)
        'Read the passed file to populate the properties
        Dim myPropertyDefs As New clsPropertyDefinitions, myReader As IO.StreamReader
        Dim myLine As String
        Dim myNames() As String, numLevels As Integer
        Dim myName As String, myType As String, myMandatory As String
        Dim index As Integer = -1
        Dim myProp As clsProperty
        Dim myBool As Boolean
        Dim myStuff() As String
        Dim myList As New List(Of String), myLevels As New List(Of Integer)
        Dim myProperty As String(), myLookup As String, myKey As String, child1 As String, child2 As String, parent As String

        ' Encoding.Default is the system ANSI code page.
        myReader = New IO.StreamReader(myFile, System.Text.Encoding.Default)
        'Lines to read for each property
        'Name (or Name,Name,... for a list with linked levels)
        'Type (TEXT, REAL, INTEGER, LIST, DATABASE, LOOKUP or DATE)
        'Mandatory (Y, or Y,N,... for a list with linked levels)
        'followed by the lines for the type:
        '1) TEXT and REAL - one line that is skipped
        '2) LIST - the entries up to a $$END line
        '   With linked levels: Level1,Level2,... up to a $$END line
        '3) DATABASE - Connection, Table, Key Field and Display Field on separate lines
        '4) LOOKUP - Key,Value up to a $$END line
        '5) DATE - the date format
        'Blank lines and lines starting with ' are skipped before each property

        While Not myReader.Peek = -1
            myLine = myReader.ReadLine
            'Skip comment lines
            Do While myLine = "" Or Strings.Left(myLine, 1) = "'"
                ' Stops at end of file while skipping, so trailing blanks or comments add no
                ' property.
                If myReader.Peek = -1 Then Exit While
                myLine = myReader.ReadLine
            Loop

            'Read the name(s), the type and the mandatory flag(s)
            myNames = Split(myLine, ",")
            ' numLevels is the number of names minus one, so a single name gives 0.
            numLevels = UBound(myNames)
            myName = myNames(0)
            myType = UCase(myReader.ReadLine)
            myMandatory = UCase(myReader.ReadLine)

            index = index + 1
            'Within the properties, Number is a special, mandatory property 
            If myName = "Number" Then
                'Don't want to read it twice
                myReader.ReadLine()
                GoTo NextLine
            End If

            'Create the property class
            myProp = New clsProperty
            myProp.Name = myName
            If myMandatory = "Y" Then myProp.Mandatory = True
            ' TEXT and REAL each consume one extra line, but INTEGER consumes none.
            If myType = "TEXT" Or myType = "REAL" Or myType = "INTEGER" Then
                If myType = "TEXT" Then myProp.PropertyType = 0
                If myType = "REAL" Then myProp.PropertyType = 3
                If myType = "INTEGER" Then myProp.PropertyType = 4

                'A free text entry. Just eat the next line. No text supplied
                If myType = "TEXT" Then myReader.ReadLine()
                If myType = "REAL" Then myReader.ReadLine()

                myPropertyDefs.Properties.Add(myProp)
            ElseIf myType = "LIST" Then
                myBool = False
                If numLevels = 0 Then
                    'Two options are possible here - either the normal drop list or the special, materials list
                    'The materials list can be specifically triggered by the property being "Material" rather than 
                    'natural code (which might get confused)
                    myProp.PropertyType = 1
                    ' Entries of a list named "Material" get a material link in the library.material
                    ' form frmPropertyMaterial writes. For example, "Steel,X" becomes "Steel" & vbTab &
                    ' "solidworks materials.X". Only the first and last fields are used.
                    If myName = "Material" Then myBool = True

                    'Simple lists. See above for the format
                    myLine = myReader.ReadLine
                    While myReader.Peek <> -1 And Strings.Left(myLine, 5) <> "$$END"
                        If myLine <> "" Then
                            If myBool Then
                                'Special material list to be read
                                myStuff = Split(myLine, ",")
                                myLine = myStuff(0)
                                If UBound(myStuff) >= 1 Then
                                    myLine = myLine & vbTab & "solidworks materials." & myStuff(UBound(myStuff))
                                End If
                            End If
                            myProp.List.Add(myLine)
                        End If
                        myLine = myReader.ReadLine
                    End While
                    myPropertyDefs.Properties.Add(myProp)
                Else
                    'Lists with linked levels. Add one property for each level
                    myStuff = Split(myMandatory, ",")
                    For i As Integer = 0 To numLevels
                        myProp = New clsProperty
                        myProp.PropertyType = 1
                        myProp.Name = myNames(i)
                        If myStuff(i) = "Y" Then myProp.Mandatory = True
                        myPropertyDefs.Properties.Add(myProp)
                    Next i

                    'Now add the children

                    'Get the field indexes

                    myList.Clear()
                    For i As Integer = 0 To myPropertyDefs.Properties.Count - 1
                        myList.Add(myPropertyDefs.Properties(i).Name)
                    Next i
                    myLevels.Clear()
                    For i As Integer = 0 To numLevels
                        ' Maps each level to its position among all properties read so far.
                        ' IndexOf returns the first match, so an earlier property with the same
                        ' name is the one that gets used.
                        myLevels.Add(myList.IndexOf(myNames(i)))
                    Next i

                    While myReader.Peek <> -1
                        myLine = myReader.ReadLine
                        If Strings.Left(myLine, 5) = "$$END" Then
                            Exit While
                        End If
                        If myLine <> "" Then
                            ' For a line like "Ford,Focus" with levels Make,Model, Make gets
                            ' "Ford" and Model gets "Make" & vbTab & "Ford" & vbTab & "Focus".
                            ' Each child entry is tagged with the previous property's name and its
                            ' parent value. Duplicate entries are skipped, and fields beyond the
                            ' number of levels are ignored.
                            myStuff = Split(myLine, ",")
                            For i As Integer = 0 To UBound(myStuff)
                                If i = 0 Then
                                    If Not myPropertyDefs.Properties(myLevels(i)).List.Contains(myStuff(0)) Then
                                        myPropertyDefs.Properties(myLevels(i)).List.Add(myStuff(0))
                                    End If
                                ElseIf i <= myLevels.Count - 1 Then
                                    If Not myPropertyDefs.Properties(myLevels(i)).List.Contains( _
                                     myList(myLevels(i) - 1) & vbTab & myStuff(i - 1) & vbTab & myStuff(i)) Then
                                        myPropertyDefs.Properties(myLevels(i)).List.Add(myList(myLevels(i) - 1) & vbTab & myStuff(i - 1) & vbTab & myStuff(i))
                                    End If
                                End If
                            Next i
                        End If
                    End While
                End If
            ElseIf myType = "DATABASE" Then
                'Connection, table, key field and display field
                myProp.PropertyType = 7
                ' Four lines are read: connection, table, key field and display field. The key
                ' field does not appear in the query.
                myProp.DBConnectionString = myReader.ReadLine
                parent = myReader.ReadLine
                child1 = myReader.ReadLine
                child2 = myReader.ReadLine
                ' Closing brackets are doubled so that names stay valid inside [ ] identifiers.
                myProp.DBQuery = "SELECT [" & Replace(child2, "]", "]]") & "] FROM [" & Replace(parent, "]", "]]") & "]"
                myPropertyDefs.Properties.Add(myProp)
            ElseIf myType = "LOOKUP" Then
                'Key,Value lines up to $$END

                'This is a user look-up
                myProp.PropertyType = 6
                'Read in the lookup keys
                myLine = myReader.ReadLine
                While myReader.Peek <> -1 And Strings.Left(UCase(myLine), 5) <> "$$END"
                    myProperty = Split(myLine, ",")
                    ' Lines with fewer than two fields are skipped, and fields after the second
                    ' are ignored.
                    If UBound(myProperty) >= 1 Then
                        myKey = myProperty(0)
                        myLookup = myProperty(1)
                        myProp.List.Add(myKey & vbTab & myLookup)
                    End If
                    myLine = myReader.ReadLine
                End While
                myPropertyDefs.Properties.Add(myProp)
            ElseIf myType = "DATE" Then
                'This is a date
                myProp.PropertyType = 5
                'Pick up the format
                myType = myReader.ReadLine
                ' Every lowercase "mm" becomes "MM", which .NET reads as month. Replace is
                ' case-sensitive here regardless of Option Compare.
                myType = Replace(myType, "mm", "MM")
                myProp.DateFormat = myType
                myPropertyDefs.Properties.Add(myProp)
            End If
' A type not listed above adds no property, and its data lines are then read as the next
' property's header.
NextLine:
        End While

        myReader.Close()

        'Remove all rows but the first and clear the lists, so that each property definition
        'gets new controls and lists when the form is re-populated
        For j As Integer = myRemoves.Count - 1 To 1 Step -1
            ' Always removes the current last row, so the shifting loop in btnRemove0_Click does
            ' no work.
            btnRemove0_Click(myRemoves(j), New System.EventArgs)
        Next j

        ' All lists are cleared, including row 0's entries, so that Populate can register the
        ' designer controls again as row 0.
        myProps.Clear()
        myTypes.Clear()
        myMandatorys.Clear()
        myDocTypes.Clear()
        myLists.Clear()
        myListStrings.Clear()
        myFormats.Clear()
        myFormatStrings.Clear()
        myFormatNumbers.Clear()
        myFormatDates.Clear()
        myDBConnections.Clear()
        myDBQueries.Clear()
        myArrows.Clear()
        myRemoves.Clear()

        'Re-populate
        Populate(myPropertyDefs)


    End Sub
End Class
