' Edits a list of strings in one of three modes and, when closed with OK, returns it through
' ReturnList as tab-separated lines. A plain list gives one entry per text line, a material list
' pairs each text line with the material at the same position in lstMaterials, and a drop-down
' list keeps a separate item list for each property and value pair. Callers fill the form with
' PopulatePreviousLists before showing it. The selection handlers swap the edited text in and out
' of the per-pair lists, and FormClosing validates and flattens the result. Option Compare Text
' makes the = and <> string tests here case-insensitive, while List.IndexOf still matches exactly.
Option Compare Text

Public Class frmPropertyList

    Private myProp As clsPropertyDefinitions
    ''' <summary>
    ''' myProperties, myValues and myLists are parallel: index i holds one property name, one value
    ''' and the items listed for that pair. A name can repeat, so each lookup takes IndexOf on the
    ''' name and then steps forward until the value at that index also matches.
    ''' </summary>
    Private myLists As New List(Of List(Of String))
    Private myValues As New List(Of String)
    Private myProperties As New List(Of String)
    ''' <summary>
    ''' The pair whose items are currently shown in tList; the handlers write tList back to this
    ''' pair before changing it.
    ''' </summary>
    Private mySelectedList As String = ""
    Private mySelectedValue As String = ""

    ''' <summary>
    ''' Built only when the form closes with OK and passes the checks; otherwise it keeps its
    ''' earlier value.
    ''' </summary>
    Private myReturnList As List(Of String)
    Public ReadOnly Property ReturnList() As List(Of String)
        Get
            Return Me.myReturnList
        End Get
    End Property

#Region " UI Functions "

    ''' <summary>
    ''' The two mode boxes exclude each other. When chkMaterial was checked, clearing it here runs
    ''' chkMaterial_CheckedChanged, whose Else branch re-enables this box and disables the material
    ''' buttons before the next line disables chkMaterial.
    ''' </summary>
    Private Sub chkPreviousDropList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPreviousDropList.CheckedChanged
        If Me.chkPreviousDropList.Checked Then
            Me.chkMaterial.Checked = False
            Me.chkMaterial.Enabled = False
            Me.cDropList.Enabled = True
            Me.cValue.Enabled = True
        Else
            Me.chkMaterial.Enabled = True
            Me.cDropList.Enabled = False
            Me.cValue.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Material mode enables editing of lstMaterials; clearing it re-enables the drop-down box.
    ''' </summary>
    Private Sub chkMaterial_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMaterial.CheckedChanged
        If Me.chkMaterial.Checked Then
            Me.chkPreviousDropList.Checked = False
            Me.chkPreviousDropList.Enabled = False
            Me.btnAdd.Enabled = True
            Me.btnRemove.Enabled = True
            Me.btnUp.Enabled = True
        Else
            Me.chkPreviousDropList.Enabled = True
            Me.btnAdd.Enabled = False
            Me.btnRemove.Enabled = False
            Me.btnUp.Enabled = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Must run before the form is shown. It sorts inList by the number of tab-separated fields and
    ''' only then stores inProp, which the selection handlers read. For example,
    ''' Color&lt;TAB&gt;Red&lt;TAB&gt;Dark and Color&lt;TAB&gt;Red&lt;TAB&gt;Light both land in the
    ''' list for the pair Color/Red, a&lt;TAB&gt;Lib.M adds line a and material Lib.M, and a line
    ''' without tabs goes straight into tList.
    ''' </summary>
    Public Sub PopulatePreviousLists(ByVal inProp As clsPropertyDefinitions, ByVal inList As List(Of String))
        'Populate the internally held properties
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim myString As String()
        Dim myName As String = ""

        For i = 0 To inList.Count - 1
            myString = Split(inList(i), vbTab)

            If UBound(myString) = 2 Then
                j = myProperties.IndexOf(myString(0))
                ' j ends at -1 when the pair has no entry yet, and a new pair is appended.
                While j > -1 AndAlso myValues(j) <> myString(1)
                    j = myProperties.IndexOf(myString(0), j + 1)
                End While
                If j = -1 Then
                    myProperties.Add(myString(0))
                    myValues.Add(myString(1))
                    myLists.Add(New List(Of String))
                    j = myLists.Count() - 1
                End If
                myLists(j).Add(myString(2))
                ' Remembers the property of the last three-field entry so the matching drop-down
                ' item can be preselected below.
                myName = myString(0)
                Me.chkPreviousDropList.Checked = True
            ElseIf UBound(myString) = 1 Then
                If Me.tList.Text <> "" Then Me.tList.Text = Me.tList.Text + vbCrLf
                Me.tList.Text = Me.tList.Text + myString(0)
                Me.lstMaterials.Items.Add(myString(1))
                Me.chkMaterial.Checked = True
            Else
                If Me.tList.Text <> "" Then Me.tList.Text = Me.tList.Text + vbCrLf
                Me.tList.Text = Me.tList.Text + inList(i)
            End If
        Next i

        Me.myProp = inProp
        ' With no defined properties the drop-down mode cannot be chosen.
        If Me.myProp.Properties.Count = 0 Then
            Me.chkPreviousDropList.Enabled = False
        Else
            Dim index As Integer = -1
            For k = 0 To Me.myProp.Properties.Count - 1
                ' The items are the property objects themselves, so later handlers read Name and
                ' List from the item at the selected index; j is reused to hold the index that Add
                ' returns.
                j = Me.cDropList.Items.Add(Me.myProp.Properties(k))
                If myName <> "" And Me.myProp.Properties(k).Name = myName Then index = j
            Next

            ' Selecting raises cDropList_SelectedIndexChanged, which needs myProp, set above, to
            ' fill cValue.
            If index > -1 Then Me.cDropList.SelectedIndex = index
        End If

    End Sub

    Private Sub frmPropertyList_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any other result leaves ReturnList unchanged and lets the form close.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Dim i As Integer
            Dim j As Integer
            Dim myString As String()
            Dim myMaterials As New List(Of String)

            myReturnList = New List(Of String)
            'Check that text is entered in the tList
            If chkPreviousDropList.Checked = True Then
                ' Each value offered for the selected property must have an entry.
                ' cValue_SelectedIndexChanged creates one when a value is first selected, and only
                ' the first value is selected automatically, so a value the user never visited
                ' cancels the close.
                For i = 0 To Me.cValue.Items.Count - 1
                    j = Me.myProperties.IndexOf(Me.mySelectedList)
                    While j > -1 AndAlso Me.myValues(j) <> Me.cValue.Items(i)
                        j = Me.myProperties.IndexOf(Me.mySelectedList, j + 1)
                    End While
                    If j = -1 Then
                        MsgBox("One of the lists for the drop down values is empty: " + Me.cValue.Items(i))
                        e.Cancel = True
                        Exit Sub
                    End If
                Next

                'Save the list that is currently being edited
                If Me.mySelectedList <> "" And Me.mySelectedValue <> "" Then
                    ' The current tList text is written back first so its last edits are included.
                    ' An empty box is stored as one empty item, because Split of an empty string
                    ' returns a single empty element.
                    i = Me.myProperties.IndexOf(Me.mySelectedList)
                    While i > -1 AndAlso Me.myValues(i) <> Me.mySelectedValue
                        i = Me.myProperties.IndexOf(Me.mySelectedList, i + 1)
                    End While
                    If i > -1 Then
                        Me.myLists(i).Clear()
                        Me.myLists(i).AddRange(Split(tList.Text, vbCrLf))
                    End If
                End If

                ' Every stored pair is written, not only the selected property, as property, value
                ' and item joined by tabs: the same shape PopulatePreviousLists reads.
                For i = 0 To Me.myProperties.Count - 1
                    For j = 0 To Me.myLists(i).Count - 1
                        myReturnList.Add(myProperties(i) + vbTab + myValues(i) + vbTab + myLists(i)(j))
                    Next j
                Next i

            ElseIf chkMaterial.Checked = True Then
                If Me.tList.Text = "" Then
                    MsgBox("The list cannot be empty.")
                    e.Cancel = True
                Else
                    myString = Split(tList.Text, vbCrLf)

                    For i = 0 To Me.lstMaterials.Items.Count - 1
                        myMaterials.Add(CStr(lstMaterials.Items(i)))
                    Next

                    ' Lines and materials pair by position, so the counts must agree. Text lines a
                    ' and b with materials Lib.M1 and Lib.M2 give a<TAB>Lib.M1 and b<TAB>Lib.M2. A
                    ' trailing line break adds an empty line that counts too.
                    If Not myMaterials.Count = UBound(myString) + 1 Then
                        MsgBox("The number of elements in the list must be the same as the number of materials.")
                        e.Cancel = True
                    Else
                        For i = 0 To UBound(myString)
                            myReturnList.Add(myString(i) + vbTab + myMaterials(i))
                        Next i
                    End If
                End If
            Else
                If Me.tList.Text = "" Then
                    MsgBox("The list cannot be empty.")
                    e.Cancel = True
                Else
                    'Split the text box in to a return list
                    myString = Split(tList.Text, vbCrLf)

                    ' Each text line becomes one entry, empty lines included.
                    For i = 0 To UBound(myString)
                        myReturnList.Add(myString(i))
                    Next i
                End If
            End If
        Else
            Exit Sub
        End If
    End Sub

    Private Sub frmPropertyList_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub cDropList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cDropList.SelectedIndexChanged
        Me.cValue.Items.Clear()
        Dim myString As String()

        ' Values for the chosen property come from the last tab-separated field of each entry in
        ' its List, with duplicates dropped, in first-seen order.
        For i As Integer = 0 To Me.myProp.Properties(Me.cDropList.SelectedIndex).List.Count - 1
            myString = Split(Me.myProp.Properties(Me.cDropList.SelectedIndex).List(i), vbTab)
            If Not Me.cValue.Items.Contains(myString(UBound(myString))) Then Me.cValue.Items.Add(myString(UBound(myString)))
        Next

        ' This runs cValue_SelectedIndexChanged while mySelectedList still holds the previous
        ' property. That lets the edited text be saved under the old pair before the next line
        ' switches it; a property without values clears the text and the selected value.
        If Me.cValue.Items.Count > 0 Then Me.cValue.SelectedIndex = 0 Else cValue_SelectedIndexChanged(Me.cValue, EventArgs.Empty)
        Me.mySelectedList = Me.cDropList.Text
    End Sub

    ''' <summary>
    ''' Runs on every value change. It is also called directly when a property has no values, which
    ''' leaves mySelectedValue empty so nothing is loaded.
    ''' </summary>
    Private Sub cValue_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cValue.SelectedIndexChanged
        Dim i As Integer

        'Save the list that is currently being edited
        If Me.mySelectedList <> "" And Me.mySelectedValue <> "" Then
            i = Me.myProperties.IndexOf(Me.mySelectedList)
            While i > -1 AndAlso Me.myValues(i) <> Me.mySelectedValue
                i = Me.myProperties.IndexOf(Me.mySelectedList, i + 1)
            End While
            If i > -1 Then
                Me.myLists(i).Clear()
                Me.myLists(i).AddRange(Split(Me.tList.Text, vbCrLf))
            End If
        End If

        Me.tList.Text = ""
        Me.mySelectedList = Me.cDropList.Text
        Me.mySelectedValue = Me.cValue.Text

        'Load the list for the new selection
        If Me.mySelectedList <> "" And Me.mySelectedValue <> "" Then
            i = Me.myProperties.IndexOf(Me.mySelectedList)
            While i > -1 AndAlso Me.myValues(i) <> Me.mySelectedValue
                Try
                    i = Me.myProperties.IndexOf(Me.mySelectedList, i + 1)
                Catch ex As Exception
                    MsgBox(ex.ToString())
                End Try
            End While
            ' An unseen pair gets an empty list at once, which lets the FormClosing check find it.
            If i = -1 Then
                Me.myProperties.Add(Me.mySelectedList)
                Me.myValues.Add(Me.mySelectedValue)
                Me.myLists.Add(New List(Of String))
            Else
                Me.tList.Text = Join(Me.myLists(i).ToArray(), vbCrLf)
            End If
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim myForm As New frmPropertyMaterial
        Dim myResult As System.Windows.Forms.DialogResult = myForm.ShowDialog()

        If Not myResult = Windows.Forms.DialogResult.OK Then Exit Sub
        ' Materials are stored as library and material joined by a dot.
        Me.lstMaterials.Items.Add(myForm.cLibrary.Text + "." + myForm.cMaterial.Text)
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        If Me.lstMaterials.SelectedIndex = -1 Then Exit Sub
        Me.lstMaterials.Items.RemoveAt(Me.lstMaterials.SelectedIndex)
    End Sub

    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Dim i As Integer = Me.lstMaterials.SelectedIndex

        ' There is nothing to move with no selection (-1) or when the top item (0) is selected.
        If Not i > 0 Then Exit Sub
        Dim myItem As String = CStr(Me.lstMaterials.Items(i))
        Me.lstMaterials.Items.RemoveAt(i)
        Me.lstMaterials.Items.Insert(i - 1, myItem)
    End Sub

End Class
